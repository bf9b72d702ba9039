' Sets up the database schema, answers lookups about computers, users and existing rows, reads
' SNMP credentials stored encrypted in TabVar, and builds software change reports. Create_Table
' runs a fixed sequence of statements for the active engine and then calls UpdateDB with the
' version GetDbVersion reports. GetChanges and GetChangesT read software rows, look up
' per-computer status strings from CheckStatusSoftware or CheckStatusSoftwareT, and attach each
' computer to the matching ReportSoftware as a new install, current install or removal. For new
' installs and removals they also call UpdateNotApproved. AlreadyExist is the shared lookup that
' AddSoftware and AddSoftware_PC depend on to decide whether a row is already present.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows.Forms
Imports CommonLibrary.ITAssetTool.DataType

Partial Public Class Database
#Region "Dichiarazioni"

#End Region

#Region "Connessione DB, Create Table, Set DB, Read and Write"

    ''' <summary>
    ''' The order of statements is significant, since later statements in each branch run against
    ''' objects created by earlier ones.
    ''' </summary>
    Public Sub Create_Table()

        If Is_MSSQL() Then
            Query(ur.ux.NE)
            Query(ur.ux.Ne_2)
            Query(ur.ux.NF)
            Query(ur.ux.Nf_2)
            Query(ur.ux.NG)
            Query(ur.ux.Ng_2)
            Query(ur.ux.NH)
            Query(ur.ux.Nh_2)
            Query(ur.ux.NI)
            Query(ur.ux.Ni_2)
            Query(ur.ux.NJ)
            Query(ur.ux.Nj_2)
            Query(ur.ux.NK)
            Query(ur.ux.Nk_2)
            Query(ur.ux.NL)
            Query(ur.ux.Nl_2)
            Query(ur.ux.NM_1)
            Query(ur.ux.Nm)
            Query(ur.ux.NN)
            Query(ur.ux.Nn_2)
            Query(ur.ux.NO)
            Query(ur.ux.No_2)
            Query(ur.ux.NP)
            Query(ur.ux.Np_2)
            Query(ur.ux.NQ)
            Query(ur.ux.Nq_2)
            Query(ur.ux.NR)
            Query(ur.ux.Nr_2)
            Query(ur.ux.NS)
            Query(ur.ux.Ns_2)
            Query(ur.ux.NT)
            Query(ur.ux.Nt_2)
            Query(ur.ux.NU)
            Query(ur.ux.Nu_2)
            Query(ur.ux.NV)
            Query(ur.ux.Nv_2)
            Query(ur.ux.NW)
            Query(ur.ux.Nw_2)
            Query(ur.ux.NX)
            Query(ur.ux.Nx_2)

            ' Streams a file line by line into batched statements, each carrying a running index
            ' and the escaped line; the first line gets index 0.
            Using sr As New StreamReader(ur.ux.NY)
                Dim line As String = ur.ux.A
                Dim i = 0
                Dim batch = ur.ux.A

                Do
                    line = sr.ReadLine()
                    If line IsNot Nothing Then
                        batch += ur.ux.Ny_2 & Escape(i) & ur.ux.de & Escape(line) & ur.ux.NZ
                    End If
                    ' i counts lines already read, so after line index 9999 it equals 10000 and
                    ' that batch of 10,000 lines is flushed.
                    i += 1
                    If batch.ToString.Length > 1 Then
                        ' Flushes occur only at the multiples of 10,000 listed here, up to
                        ' 100,000; any lines after that build up in one batch until the file ends.
                        If i = 10000 Or i = 20000 Or i = 30000 Or i = 40000 Or i = 50000 Or i = 60000 Or i = 70000 Or i = 80000 Or i = 90000 Or i = 100000 Then
                            FastWrite(batch)
                            batch = ur.ux.A
                        End If
                    End If
                Loop Until line Is Nothing

                ' Writes the remainder; a 25,000-line file is flushed at 10,000 and 20,000, and
                ' the last 5,000 lines are written here.
                If batch.ToString.Length > 1 Then
                    FastWrite(batch)
                    batch = ur.ux.A
                End If

                sr.Close()
            End Using

            Query(ur.ux.Nz_2)
            Query(ur.ux.nA_3)
            Query(ur.ux.na_4)
            Query(ur.ux.nB)
            Query(ur.ux.nb_2)
            Query(ur.ux.nC)
            Query(ur.ux.nc_2)
            Query(ur.ux.nD)
            Query(ur.ux.nd_2)
        Else
            ' SQLite branch; a few of the same statements also run in the SQL Server branch.
            Query(ur.ux.nE_3)
            Query(ur.ux.ne_4)
            Query(ur.ux.nF_3)
            Query(ur.ux.nf_4)
            Query(ur.ux.nG_3)
            Query(ur.ux.ng_4)
            Query(ur.ux.nH_3)
            Query(ur.ux.nh_4)
            Query(ur.ux.nI_3)
            Query(ur.ux.ni_4)
            Query(ur.ux.nJ_3)
            Query(ur.ux.nj_4)

            Query(ur.ux.nK_3)
            Query(ur.ux.nk_4)
            Query(ur.ux.nL_3)
            Query(ur.ux.nl_4)
            Query(ur.ux.nM_3)
            Query(ur.ux.Nm)
            Query(ur.ux.NN)
            Query(ur.ux.Nn_2)

            Query(ur.ux.nm_4)

            Query(ur.ux.nN_3)
            Query(ur.ux.nn_4)
            Query(ur.ux.nO_3)
            Query(ur.ux.Jr)

            Query(ur.ux.no_4)
            Query(ur.ux.nP_3)
            Query(ur.ux.np_4)
            Query(ur.ux.nQ_3)
            Query(ur.ux.nq_4)
            Query(ur.ux.nR_3)
            Query(ur.ux.nr_4)
            Query(ur.ux.nS_3)
            Query(ur.ux.ns_4)

            Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.my, 0)

            Dim Versione As String
            ' A new GUID is altered and upper-cased, then passed to SetConfig, so each newly
            ' created SQLite database receives its own distinct value.
            Versione = Guid.NewGuid.ToString.Replace(ur.ux.Ck, ur.ux.A).ToUpper
            SetConfig(ur.ux.mZ, ur.ux.mz_2, ur.ux.CF, ur.ux.A, 25, ur.ux.A, ur.ux.A, ur.ux.NA, ur.ux.CF, ur.ux.A, ur.ux.CF, Versione, ur.ux.A, ur.ux.A, ur.ux.A, ur.ux.A, ur.ux.CF, ur.ux.A, ur.ux.A, ur.ux.A, ur.ux.BE, ur.ux.A, ur.ux.Na_2)

            ' Closes the shared connection once the SQLite setup is done.
            Connessione_.Close()

        End If

        ' Both branches end here, so the upgrade steps for the reported version always run after
        ' creation.
        UpdateDB(GetDbVersion())
    End Sub

#End Region

    ''' <summary>
    ''' ComputerName is untyped; it is escaped and trimmed and placed into a fixed query.
    ''' </summary>
    Public Function Get_Last_Id_ComputerName(ComputerName) As Long

        Dim strSQL = ur.ux.nT_3 & Trim(Escape(ComputerName)) & ur.ux.aT

        Dim Ret As Long = 0
        Using reader2 As DbDataReader = QueryReaderStart(strSQL, Nothing)
            ' Every row is read and the last value kept; a value that cannot be converted to Long
            ' is ignored, and 0 is returned when no row gives one.
            While reader2.Read
                Try
                    Ret = reader2.Item(ur.ux.fa)
                Catch ex As Exception

                End Try

            End While
            If Ret = Nothing Then
                Ret = 0
            End If

        End Using

        Return Ret

    End Function

    ''' <summary>
    ''' Works only on SQLite: it opens the connection if needed, waits 10 seconds if it is still
    ''' connecting, and runs one command; on SQL Server it does nothing.
    ''' </summary>
    Public Function Vacum()
        Dim cn As DbConnection
        cn = GetConnessione()
        If Not Is_MSSQL() Then
            Try
                If cn.State <> ConnectionState.Open Then
                    cn.Close()
                    cn.Open()
                End If
                If cn.State = ConnectionState.Connecting Then
                    Thread.Sleep(10000)
                End If

                ' The command is typed as SQLiteCommand, so the connection from GetConnessione
                ' must be a SQLite connection here.
                Dim Command As SQLiteCommand = cn.CreateCommand()
                Command.CommandText = ur.ux.nt_4
                Command.ExecuteNonQuery()
                Command.Dispose()

                ' Any error is swallowed and the result is always 0.
                cn.Close()
            Catch ex As Exception

            End Try
        End If


        Return 0
    End Function

    Public Function Get_Last_User_Used_a_Computer(Id_Computer As String) As String

        Dim strSQL As String

        If Is_MSSQL() Then
            strSQL = ur.ux.nU_3
        Else
            strSQL = ur.ux.nu_4
        End If

        Dim Ret As String = ur.ux.A
        ' Id_Computer is bound as a parameter instead of being joined into the query text.
        Dim Parameters As New Dictionary(Of String, Object) From {
           {ur.ux.Gp, Id_Computer}
        }
        Using reader2 As DbDataReader = QueryReaderStart(strSQL, Parameters)
            ' Only the first row is read, and its value is trimmed.
            If reader2.Read Then
                Ret = reader2.Item(ur.ux.fM_1).ToString.Trim
            End If
        End Using
        ' When Ret is still equal to its starting text, the DN text is returned instead.
        If Ret = ur.ux.A Then
            Ret = ur.ux.DN
        End If

        Return Ret
    End Function

    ''' <summary>
    ''' The return value is untyped. It holds the named column of the last row read, the Og_2 text
    ''' after a read error, or 999999 when no reader is returned.
    ''' </summary>
    Public Function AlreadyExist(ByVal table As TableList _
                                 , ByVal where As String _
                                 , ByVal values As Dictionary(Of String, Object) _
                                 , Optional ByVal top As String = Nothing)

        Dim strFrom As String = ur.ux.A
        Dim strSQL As String
        Dim temp As String = ur.ux.DN

        ' Maps each TableList value to a FROM text; any value not listed keeps strFrom at its
        ' starting text.
        Select Case table
            Case TableList.Computer
                strFrom = ur.ux.nV_3
            Case TableList.Config
                strFrom = ur.ux.nv_4
            Case TableList.Connected
                strFrom = ur.ux.nW_3
            Case TableList.Dashboard
                strFrom = ur.ux.nw_4
            Case TableList.OperatingSystem
                strFrom = ur.ux.nX_3
            Case TableList.Report
                strFrom = ur.ux.nx_4
            Case TableList.Security
                strFrom = ur.ux.nY_3
            Case TableList.Software
                strFrom = ur.ux.io
            Case TableList.SoftwarePc
                strFrom = ur.ux.ny_4
            Case TableList.Exclusion
                strFrom = ur.ux.nZ_3
            Case TableList.SAM_TARGET
                strFrom = ur.ux.nz_4
            Case TableList.SAM
                strFrom = ur.ux.HU
            Case TableList.Reference
                strFrom = ur.ux.OA
            Case TableList.Note
                strFrom = ur.ux.Oa_2
            Case TableList.Login
                strFrom = ur.ux.OB
            Case TableList.Tab_Var
                strFrom = ur.ux.Ob_2
            Case TableList.Syslog
                strFrom = ur.ux.OC
            Case TableList.SyslogConfig
                strFrom = ur.ux.Oc_2
            Case TableList.Smnp
                strFrom = ur.ux.OD
            Case TableList.Share
                strFrom = ur.ux.Od_2
            Case TableList.SoftwarePcT
                strFrom = ur.ux.OE
        End Select

        ' A non-null top wraps the FROM text between two fixed pieces.
        If top IsNot Nothing Then
            strFrom = ur.ux.Oe_2 + top + ur.ux.[OF]
        End If

        strSQL = ur.ux.Of_2 + strFrom + ur.ux.gb
        ' Nothing and "" both skip the WHERE clause, and the trim test also skips whitespace-only
        ' text.
        If where <> Nothing Then
            If where.Trim.Length > 0 Then
                strSQL &= ur.ux.Df + where
            End If
        End If

        ' values supplies the parameter values used by the WHERE text.
        Using reader As DbDataReader = QueryReaderStart(strSQL, values)

            If reader IsNot Nothing Then
                Try
                    While reader.Read
                        temp = reader.Item(ur.ux.Ei_2).ToString
                    End While

                Catch ex As Exception
                    Console.WriteLine(Now & ur.ux.DB & ex.ToString)
                    ' Errors are logged with code 5688.
                    Logger.Log(Logger.ErrorLevel.LOG_ERR, ur.ux.OG & ex.Message, 5688)
                    temp = ur.ux.Og_2
                End Try

            Else
                ' Callers apply CInt to the result, so when no reader is returned, AddSoftware's
                ' "<= 0" test treats the row as already existing and produces no insert.
                temp = 999999
            End If

        End Using

        Return temp

    End Function

    Public Function GetSNMPAuth(ByVal user As String)

        ' Reads TabVar rows whose Field is the user name plus a fixed suffix.
        Dim tabVars = GetTabVar(ur.ux.OH, user & ur.ux.Oh_2, Nothing, Nothing, ur.ux.A)

        For Each riga In tabVars
            ' Each Value is decrypted with AES_Decrypt using pippa, and the first decrypted value
            ' that starts with the expected prefix is returned; Nothing is returned when none
            ' does.
            Dim value As String = AES.AES_Decrypt(riga.Value, pippa)
            If value.StartsWith(ur.ux.OI) Then
                Return value
            End If
        Next
        Return Nothing
    End Function

    Public Function GetSNMPPriv(ByVal user As String)

        ' Same lookup as GetSNMPAuth, with a different Field suffix and prefix.
        Dim tabVars = GetTabVar(ur.ux.OH, user & ur.ux.Oi_2, Nothing, Nothing, ur.ux.A)

        For Each riga In tabVars
            Dim value As String = AES.AES_Decrypt(riga.Value, pippa)
            If value.StartsWith(ur.ux.OJ) Then
                Return value
            End If
        Next
        Return Nothing
    End Function

    Public Function GetDBMemoryBackupConnection()

        Dim currentConnctionString As String = GetConnectionString(Nothing, Nothing, False)

        ' Opens a second SQLite connection that receives the copy.
        Dim sqlite_conn As New SQLiteConnection(ur.ux.Oj_2)
        sqlite_conn.Open()

        Dim fileConnection As New SQLiteConnection(currentConnctionString)

        fileConnection.Open()
        ' With -1 as the page count, BackupDatabase copies every page of the file database in one
        ' step.
        fileConnection.BackupDatabase(sqlite_conn, ur.ux.Ok, ur.ux.Ok, -1, Nothing, -1)
        fileConnection.Close()


        ' The file connection is closed, but the copy is returned open, and the caller must close
        ' it.
        Return sqlite_conn

    End Function

    ''' <summary>
    ''' cn is late-bound; any failure, including a Nothing argument, is ignored.
    ''' </summary>
    Public Sub CloseConnection(cn)
        Try
            cn.Close()
        Catch ex As Exception

        End Try
    End Sub

    Public Function GetChanges(ByVal cn As Object, ByVal flagupd As Boolean, ByVal righe As Integer, ByVal where_select As String, ByVal ComputerList As Computer(), Optional id_softwareX As Integer = 0)
        Dim id_software As Integer

        ' On SQLite a given connection is kept and Nothing is replaced; on SQL Server a new
        ' SqlConnection always replaces the argument.
        If Not Is_MSSQL() Then
            If cn Is Nothing Then
                cn = New SQLiteConnection(CStr(GetConnectionString(Nothing, Nothing, False)))
            End If
        Else
            cn = New SqlConnection(GetConnectionString(Nothing, MSSQL_parameters, True))
        End If

        Dim listStatus As New Dictionary(Of String, String)

        If id_softwareX <> 0 Then
            If id_softwareX <> Nothing Then
                ' Statuses for the one software id are copied in, and the first value for a key is
                ' kept.
                Dim Lista As Dictionary(Of String, String) = CheckStatusSoftware(cn, id_softwareX, True)

                For Each element In Lista
                    If Not listStatus.ContainsKey(element.Key) Then
                        listStatus.Add(element.Key, element.Value)
                    End If
                Next
            End If
        End If

        ' Without a software id, the statuses of all software replace the dictionary.
        If id_softwareX = 0 Or id_softwareX = Nothing Then
            Dim Sw_results As Dictionary(Of String, Integer) = CheckIfSoftwareIsInstalled()
            listStatus = CheckStatusSoftware(cn, 0, False)
        End If

        Dim str As String = Nothing
        Dim select_software As String = Nothing
        ' A non-zero id adds a filter that limits the rows to that software.
        If id_softwareX <> Nothing Then select_software = ur.ux.Ol & id_softwareX & ur.ux.OM

        Dim where_sel_for_select As String

        ' flagupd chooses between two filter suffixes for each engine; where_select must not be
        ' Nothing, because its Length is read.
        If Not flagupd Then

            where_sel_for_select = ur.ux.A
            If Not Is_MSSQL() Then
                where_sel_for_select = select_software + ur.ux.Om_2
            Else
                where_sel_for_select = select_software + ur.ux.[ON]
            End If

            If where_select.Length > 0 Then
                str = ur.ux.jM + where_select + ur.ux.OM + where_sel_for_select
            Else
                str = ur.ux.jM + where_sel_for_select
            End If

        End If

        If flagupd Then

            where_sel_for_select = ur.ux.A
            If Not Is_MSSQL() Then
                where_sel_for_select = select_software + ur.ux.On_2

            Else
                where_sel_for_select = select_software + ur.ux.OO
            End If

            If where_select.Length > 0 Then
                str = ur.ux.Oo_2 + where_select + ur.ux.OP + where_sel_for_select
            Else
                str = ur.ux.jM + where_sel_for_select
            End If

        End If

        Dim strSQL As String

        If Not Is_MSSQL() Then
            strSQL = ur.ux.Op_2 + str
        Else
            strSQL = ur.ux.OQ_1 + str
        End If


        Dim ComputerSoftware As List(Of ReportSoftware) = New List(Of ReportSoftware)
        Using reader As DbDataReader = QueryReaderStart(strSQL, Nothing)
            Try

                ' Each row becomes a ReportSoftware built from three trimmed columns, with the id
                ' set separately.
                While reader.Read
                    Dim CS As New ReportSoftware(Trim(reader.Item(ur.ux.jo)) _
                                                 , Trim(reader.Item(ur.ux.jP)) _
                                                 , Trim(reader.Item(ur.ux.CH)))

                    id_software = reader.Item(ur.ux.Ei_2)

                    CS.SetIdSoftware(id_software)

                    ComputerSoftware.Add(CS)

                End While

                For Each CS In ComputerSoftware
                    id_software = CS.Id_Software
                    For Each pc As ITAssetTool.DataType.Computer In ComputerList

                        ' tot is read once for each computer and software pair, so a computer that
                        ' is both newly installed and removed still gets tot + 1; with tot 3, 4 is
                        ' stored either way.
                        Dim tot As Integer = CType(GetSoftwareNotApproved(pc.Id), List(Of String)).Count
                        If Not Is_MSSQL() Then

                            Try
                                ' Status keys combine the software id, a separator, the computer
                                ' id and one of three suffixes; a value equal to kO selects the
                                ' matching list.
                                If listStatus(id_software & ur.ux.I & pc.Id & ur.ux.Oq) = ur.ux.kO Then
                                    ' On SQLite a missing key raises KeyNotFoundException, which
                                    ' is caught separately for each of the three lookups.
                                    CS.NewInstallAddPC(pc)
                                    UpdateNotApproved(pc.Serial, tot + 1)
                                End If
                            Catch ex As Exception

                            End Try

                            Try
                                If listStatus(id_software & ur.ux.I & pc.Id & ur.ux.[OR]) = ur.ux.kO Then
                                    CS.CurrentlyInstallAddPC(pc)
                                End If
                            Catch ex As Exception

                            End Try

                            Try
                                If listStatus(id_software & ur.ux.I & pc.Id & ur.ux.Or_2) = ur.ux.kO Then
                                    CS.RemovedAddPC(pc)
                                    UpdateNotApproved(pc.Serial, tot + 1)
                                End If
                            Catch ex As Exception

                            End Try

                        Else 'SE MSSQL SERVER

                            ' On SQL Server, ContainsKey guards each lookup instead of an
                            ' exception.
                            Dim chiave As String = id_software & ur.ux.I & pc.Id & ur.ux.Oq
                            If listStatus.ContainsKey(chiave) AndAlso listStatus(chiave) = ur.ux.kO Then
                                CS.NewInstallAddPC(pc)
                                UpdateNotApproved(pc.Serial, tot + 1)
                            End If

                            chiave = id_software & ur.ux.I & pc.Id & ur.ux.[OR]
                            If listStatus.ContainsKey(chiave) AndAlso listStatus(chiave) = ur.ux.kO Then
                                CS.CurrentlyInstallAddPC(pc)
                            End If

                            chiave = id_software & ur.ux.I & pc.Id & ur.ux.Or_2
                            If listStatus.ContainsKey(chiave) AndAlso listStatus(chiave) = ur.ux.kO Then
                                CS.RemovedAddPC(pc)
                                UpdateNotApproved(pc.Serial, tot + 1)
                            End If

                        End If
                    Next
                Next

            Catch ex As Exception
                ' An error stops the matching; it is logged with the query, and the entries built
                ' so far are kept.
                Console.WriteLine(ex)
                Logger.Log(Logger.ErrorLevel.LOG_ERR, ur.ux.OS + strSQL + ur.ux.DB & ex.Message, 0)

            End Try
        End Using

        ' After the reader closes, each entry's id is looked up again by name, version and vendor;
        ' the last matching row wins, and with no match the id read earlier is kept.
        For Each CS In ComputerSoftware
            str = ur.ux.Os_2 + Escape(CS.NomeSoftware) + ur.ux.OT + Escape(CS.VersioneSoftware) + ur.ux.Ot_2 + Escape(CS.Vendor) + ur.ux.aT
            strSQL = ur.ux.OU + str
            Using reader2 As DbDataReader = QueryReaderStart(strSQL, Nothing)
                While reader2.Read
                    CS.SetIdSoftware(reader2.Item(ur.ux.Ei_2))
                End While
            End Using

        Next

        Return ComputerSoftware
    End Function

    ''' <summary>
    ''' Works like GetChanges, but selects and keys the statuses by software name instead of id.
    ''' </summary>
    Public Function GetChangesT(ByVal cn As Object, ByVal flagupd As Boolean, ByVal righe As Integer, ByVal where_select As String, ByVal ComputerList As Computer(), Optional softwareNameX As String = Nothing) As List(Of ReportSoftware)

        If Not Is_MSSQL() Then
            If cn Is Nothing Then
                cn = New SQLiteConnection(CStr(GetConnectionString(Nothing, Nothing, False)))
            End If
        Else
            cn = New SqlConnection(GetConnectionString(Nothing, MSSQL_parameters, True))
        End If

        Dim listStatus As New Dictionary(Of String, String)

        If Not String.IsNullOrEmpty(softwareNameX) Then

            ' Statuses for the named software are copied in, and the first value for a key is
            ' kept.
            Dim Lista = CheckStatusSoftwareT(cn, softwareNameX, False)

            For Each element In Lista
                If Not listStatus.ContainsKey(element.Key) Then
                    listStatus.Add(element.Key, element.Value)
                End If
            Next

        End If


        ' Without a name, the statuses of all software, keyed by id, replace the dictionary.
        If String.IsNullOrEmpty(softwareNameX) Then
            Dim Sw_results As Dictionary(Of String, Integer) = CheckIfSoftwareIsInstalled()
            listStatus = CheckStatusSoftware(cn, 0, False)
        End If

        Dim str As String = Nothing
        Dim select_software As String = Nothing
        ' The name is escaped and wrapped in fixed text to filter the rows.
        If Not String.IsNullOrEmpty(softwareNameX) Then select_software = ur.ux.Ou_2 & Escape(softwareNameX) & ur.ux.Ez

        Dim where_sel_for_select As String = ur.ux.A

        If Not flagupd Then

            If Not Is_MSSQL() Then
                where_sel_for_select = select_software + ur.ux.OV
            Else
                where_sel_for_select = select_software + ur.ux.Ov_2
            End If
        Else
            If Not Is_MSSQL() Then
                where_sel_for_select = select_software + ur.ux.OW

            Else
                where_sel_for_select = select_software + ur.ux.Ow_2

            End If
        End If

        ' Unlike GetChanges, both flagupd cases use the same prefix; where_select must not be
        ' Nothing.
        If where_select.Length > 0 Then
            str = ur.ux.jM + where_select + ur.ux.OM + where_sel_for_select
        Else
            str = ur.ux.jM + where_sel_for_select
        End If


        Dim strSQL As String

        If Not Is_MSSQL() Then
            strSQL = ur.ux.OX + str
        Else
            ' On SQL Server a fixed suffix is also appended after the filter.
            strSQL = ur.ux.Ox_2 + str + ur.ux.OY
        End If

        Dim ComputerSoftware As List(Of ReportSoftware) = New List(Of ReportSoftware)

        Dim ComputerSoftwareRET As New List(Of ReportSoftware)
        Dim strSoft As String

        strSoft = softwareNameX

        Using reader As DbDataReader = QueryReaderStart(strSQL, Nothing)
            Try
                While reader.Read

                    Dim CS As New ReportSoftware(Trim(reader.Item(ur.ux.jo)) _
                                                 , Trim(reader.Item(ur.ux.jP)) _
                                                 , Trim(reader.Item(ur.ux.CH)))
                    CS.SetIdSoftware(reader.Item(ur.ux.Ei_2))
                    ComputerSoftware.Add(CS)

                End While

                For Each CS In ComputerSoftware
                    ' Keys are built from the given name, or from each row's Id_Software when no
                    ' name was given, so the key format matches the dictionary that was filled.
                    If String.IsNullOrEmpty(softwareNameX) Then strSoft = CS.Id_Software
                    For Each pc As ITAssetTool.DataType.Computer In ComputerList

                        If Not Is_MSSQL() Then
                            Try
                                If listStatus(strSoft & ur.ux.I & pc.Id & ur.ux.Oq) = ur.ux.kO Then
                                    CS.NewInstallAddPC(pc)
                                    ' Here UpdateNotApproved always receives 1, not a count from
                                    ' GetSoftwareNotApproved.
                                    UpdateNotApproved(pc.Serial, 1)
                                End If
                            Catch ex As Exception

                            End Try

                            Try
                                If listStatus(strSoft & ur.ux.I & pc.Id & ur.ux.[OR]) = ur.ux.kO Then
                                    CS.CurrentlyInstallAddPC(pc)
                                End If
                            Catch ex As Exception

                            End Try

                            Try
                                If listStatus(strSoft & ur.ux.I & pc.Id & ur.ux.Or_2) = ur.ux.kO Then
                                    CS.RemovedAddPC(pc)
                                    UpdateNotApproved(pc.Serial, 1)
                                End If
                            Catch ex As Exception

                            End Try
                        Else 'se software su MSSQL
                            Dim chiave As String = strSoft & ur.ux.I & pc.Id & ur.ux.Oq
                            If listStatus.ContainsKey(chiave) AndAlso listStatus(chiave) = ur.ux.kO Then
                                CS.NewInstallAddPC(pc)
                                UpdateNotApproved(pc.Serial, 1)
                            End If

                            chiave = strSoft & ur.ux.I & pc.Id & ur.ux.[OR]
                            If listStatus.ContainsKey(chiave) AndAlso listStatus(chiave) = ur.ux.kO Then
                                CS.CurrentlyInstallAddPC(pc)
                            End If

                            chiave = strSoft & ur.ux.I & pc.Id & ur.ux.Or_2
                            If listStatus.ContainsKey(chiave) AndAlso listStatus(chiave) = ur.ux.kO Then
                                CS.RemovedAddPC(pc)
                                UpdateNotApproved(pc.Serial, 1)
                            End If
                        End If
                    Next
                    ' Only entries whose matching finished are added, so an error returns the
                    ' completed entries, and no id refresh follows.
                    ComputerSoftwareRET.Add(CS)
                Next

            Catch ex As Exception
                Console.WriteLine(ex)
                Logger.Log(Logger.ErrorLevel.LOG_ERR, ur.ux.Oy_2 & strSQL & ur.ux.DB & ex.Message, 0)

            End Try
        End Using

        Return ComputerSoftwareRET
    End Function


End Class
