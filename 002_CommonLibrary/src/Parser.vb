Namespace ITAssetTool

    ''' <summary>
    ''' Strings of Database.Approval (software approval, mass approval, new process/software checks), used there as bare
    ''' names through its Imports CommonLibrary.ITAssetTool.Parser. As members of an imported type, SELECT, EMPTY, SPACE
    ''' and VERSION out-rank System.Data.Select, System.Empty, Strings.Space and System.Version.
    ''' The WHERE clauses are built as Column = 'value' AND ...: EQUAL opens the quote, AND closes and reopens it, and
    ''' AutoCloseStringa closes the last one.
    ''' </summary>
    Public Class Parser

        ' SQL pieces
        Public Shared ReadOnly Property [SELECT] As String = "SELECT "
        Public Shared ReadOnly Property WHERE As String = " WHERE "
        Public Shared ReadOnly Property EQUAL As String = " = '"
        Public Shared ReadOnly Property [AND] As String = "' AND "
        Public Shared ReadOnly Property AutoCloseStringa As String = "'"
        Public Shared ReadOnly Property BIG_COUNT As String = "COUNT"
        Public Shared ReadOnly Property Collapse As String = "("
        Public Shared ReadOnly Property BrackCl As String = ")"
        Public Shared ReadOnly Property AS_COUNTER As String = " AS Id"
        Public Shared ReadOnly Property SPACE As String = " "
        Public Shared ReadOnly Property EMPTY As String = ""

        ' Tables
        Public Shared ReadOnly Property F_COMPUTER_HAS_SOFTWARE As String = " FROM SoftwarePcT"
        Public Shared ReadOnly Property F_PROCESS As String = " FROM Process"
        Public Shared ReadOnly Property F_SOFTWARE As String = " FROM Software"

        ' Approvals: one SoftwarePcT row (Removed = 0) per computer and approved software id (negative: its removal);
        ' ChangeApprovedSoftwareT keeps the software name there instead of the id.
        ' Columns (also the parameter names of INS_COMPUTER_HAS_SW)
        Public Shared ReadOnly Property C_ID As String = "Id"
        Public Shared ReadOnly Property CAPITAL_ID As String = "Id"
        Public Shared ReadOnly Property COMPUTER_ID As String = "Id_Computer"
        Public Shared ReadOnly Property SOFTWARE_ID As String = "Id_Software"
        Public Shared ReadOnly Property REMOVED As String = "Removed"
        Public Shared ReadOnly Property APPROVATO As String = "Approved"
        Public Shared ReadOnly Property DATAORA As String = "Date"
        Public Shared ReadOnly Property PROCESS_NAME As String = "Name"
        Public Shared ReadOnly Property SOFTWARE_NAME As String = "Name"
        Public Shared ReadOnly Property VERSION As String = "Version"
        Public Shared ReadOnly Property VENDOR As String = "Vendor"

        ' Values
        Public Shared ReadOnly Property BL_NO As String = "0"
        Public Shared ReadOnly Property FALSE_VALUE As String = "0"
        ' Prefix of a removed software's id (stored and searched as a negative id)
        Public Shared ReadOnly Property NOT_OPERATOR As String = "-"

        ' Statements
        Public Shared ReadOnly Property INS_COMPUTER_HAS_SW As String = "INSERT INTO SoftwarePcT (Id_Computer, Id_Software, Approved, Date) VALUES (@Id_Computer, @Id_Software, @Approved, @Date)"
        Public Shared ReadOnly Property UP_COMPUTER_HAS_SW As String = "UPDATE SoftwarePcT SET Removed = '1' WHERE "

        ' TabVar code, fields and values of the mass approval
        Public Shared ReadOnly Property TAB_VAR_SERV As String = "SERVICE"
        Public Shared ReadOnly Property MASS As String = "MASS_APPROVAL"
        Public Shared ReadOnly Property APPROVE_SW_ANN As String = "APPROVE_SOFTWARE_ALL"
        Public Shared ReadOnly Property PROGRESS_INDEX_APP_SW As String = "PROGRESS_APPROVAL"
        ' Empty: no ORDER BY in GetTabVar, no value filter in RemoveTabVar, no id filter in UpdateTabVar
        Public Shared ReadOnly Property THREAD_0 As String = ""
        Public Shared ReadOnly Property SAFE_END_Thread As String = ""

        ' Console log type
        Public Shared ReadOnly Property UPDATE_SERVICE As String = "UpdateService"

        ' Messages
        Public Shared ReadOnly Property SOFTWARE_CHANGED As String = "Software approval recorded: computer "
        Public Shared ReadOnly Property REAPPROVED As String = "Software approval withdrawn: computer "
        Public Shared ReadOnly Property WithParam As String = ", software "
        Public Shared ReadOnly Property ERROR_NO_SW_ASSOCIANDO As String = "Error while changing the approval of the software"
        Public Shared ReadOnly Property CENTRAL_ERROR_UPDATE_SOFTWARE As String = "Error while changing the software approval: computer "
        Public Shared ReadOnly Property EXCEPTION_COMPUTER_NOT_PRESENT As String = " Mass approval: no computers in the inventory"
        Public Shared ReadOnly Property EXCEPTION_TABVAR_INTERRUPT As String = " Mass approval interrupted"
        Public Shared ReadOnly Property EXCEPTION_COMPUTER_COUNTER As String = " Mass approval: computer "
        Public Shared ReadOnly Property LIST_REFERENCE As String = " of "
        Public Shared ReadOnly Property STARTING_SW_APPROVAL As String = " Mass software approval started"
        Public Shared ReadOnly Property SUCCESSFUL_SW_APPROVAL As String = " Mass software approval completed"
        Public Shared ReadOnly Property ERR_UPDATING_SW As String = " Error while reading the processes"

    End Class

End Namespace
