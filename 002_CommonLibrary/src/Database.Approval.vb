' Manages the links between computers and software entries for approval, and runs batched SQL
' writes on the shared connection. ChangeApprovedSoftware and ChangeApprovedSoftwareT look up an
' existing computer-software row. They then insert an unapproved row or run the approval update,
' and shift the computer's not-approved counter through UpdateNotApproved. MassApproval walks
' every computer and picks one of those two variants from a service table variable. It reports
' progress through table variables while a MASS entry stays present as its run flag. FastUpdate
' and FastWrite send multi-statement text inside a transaction, with SplitQueries cutting the text
' into statements, and IsNewProcess and IsNewSoftware answer existence checks by row count.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Data.Common
Imports CommonLibrary.ITAssetTool.DataType
Imports CommonLibrary.ITAssetTool.Parser
Imports Microsoft.Win32

Partial Public Class Database

    ''' <summary>
    ''' Handles every id that ProcessX derives from id_software. For each id it reads the matching
    ''' non-removed row. When no row is found, trovatosw stays Nothing, which the late-bound
    ''' comparison treats as 0, and an insert follows if ForzaA differs from FALSE_VALUE. When a
    ''' positive id is found, the update runs if ForzaA differs from 1. The return value only tells
    ''' whether the last processed id had a row; an empty id list returns False.
    ''' </summary>
    Function ChangeApprovedSoftware(computer As Object, id_software As Object, Optional ForzaA As Object = Nothing, Optional Removed As Object = False)
        ' The connection is closed before reopening so that any non-Open state is reset; if it
        ' still reports Connecting, the code waits a fixed 10 seconds.
        Dim Connessione = GetConnessione()
        If Connessione.State <> ConnectionState.Open Then
            Connessione.Close()
            Connessione.Open()
        End If
        If Connessione.State = ConnectionState.Connecting Then
            Thread.Sleep(10000)
        End If
        Dim ListaSoftware As List(Of Integer) = ProcessX(id_software)
        Dim trovatosw As Object = Nothing
        For Each id_new_software In ListaSoftware

            Dim sRem As String = Nothing
            ' Reset for each id, so a row found for an earlier id cannot steer the insert or
            ' update choice for this one.
            trovatosw = Nothing

            ' The NOT_OPERATOR prefix goes into both the lookup and the stored software id, so the
            ' plain and prefixed forms are tracked as separate rows.
            If Removed = True Then

                sRem = NOT_OPERATOR

            End If
            Dim selectQuery As String = [SELECT] & C_ID + F_COMPUTER_HAS_SOFTWARE + WHERE & COMPUTER_ID & EQUAL & computer.Id & [AND] & SOFTWARE_ID & EQUAL & sRem & Escape(id_new_software) & [AND] & ITAssetTool.Parser.REMOVED & EQUAL & BL_NO + AutoCloseStringa

            ' If several rows match, only the id of the last one read is kept.
            Using dr = QueryReaderStart(selectQuery)
                While dr.Read
                    trovatosw = dr(CAPITAL_ID)
                End While
            End Using

            ' An exception in either branch shows a message box and returns False at once, so
            ' later ids in ListaSoftware are not processed.
            Try

                If trovatosw = 0 AndAlso ForzaA <> FALSE_VALUE Then

                    If Connessione.State <> ConnectionState.Open Then
                        Connessione.Close()
                        Connessione.Open()
                    End If
                    If Connessione.State = ConnectionState.Connecting Then
                        Thread.Sleep(10000)
                    End If

                    ' New rows are always written unapproved (BL_NO), stamped with the current
                    ' time as an epoch value.
                    Dim parameters As New List(Of DbParameter)

                    AddParameters(parameters, New Dictionary(Of String, Object) From {
                        {COMPUTER_ID, computer.Id},
                        {SOFTWARE_ID, sRem & id_new_software},
                        {APPROVATO, BL_NO},
                        {DATAORA, ManagementDate.DateTimeToEpoch(Now)}
                    })

                    ' A Nothing result from Query signals failure; returning here skips the
                    ' counter change for this id and for all remaining ids.
                    If Query(INS_COMPUTER_HAS_SW, parameters.ToArray) Is Nothing Then Return False
                    Logger.Log(Logger.ErrorLevel.LOG_DEBUG, SOFTWARE_CHANGED & computer.Id & WithParam & id_new_software, 0)
                    ' A delta of -1 goes to the counter keyed by Hostname. The connection is then
                    ' closed, and the state check of the next write reopens it.
                    UpdateNotApproved(computer.Hostname, -1)
                    Connessione.Close()

                End If

                If trovatosw > 0 AndAlso ForzaA <> 1 Then

                    If Connessione.State <> ConnectionState.Open Then
                        Connessione.Close()
                        Connessione.Open()
                    End If
                    If Connessione.State = ConnectionState.Connecting Then
                        Thread.Sleep(10000)
                    End If

                    ' This statement is concatenated rather than parameterized, so the id passes
                    ' through Escape. It matches on computer and prefixed software id only,
                    ' without the REMOVED filter used by the lookup. The counter then gets +1.
                    If Query(UP_COMPUTER_HAS_SW & COMPUTER_ID & EQUAL & computer.Id & [AND] & SOFTWARE_ID & EQUAL & sRem & Escape(id_new_software) & AutoCloseStringa) Is Nothing Then Return False
                    Logger.Log(Logger.ErrorLevel.LOG_DEBUG, REAPPROVED & computer.Id & WithParam & id_new_software, 0)
                    UpdateNotApproved(computer.Hostname, 1)
                    Connessione.Close()

                End If

            Catch ex As Exception

                MsgBox(ERROR_NO_SW_ASSOCIANDO)
                Logger.Log(Logger.ErrorLevel.LOG_DEBUG, CENTRAL_ERROR_UPDATE_SOFTWARE & computer.Id & WithParam & id_new_software, 0)
                Return False

            End Try

        Next

        If trovatosw Is Nothing Then

            ChangeApprovedSoftware = False
        Else
            ChangeApprovedSoftware = True
        End If
    End Function


    ''' <summary>
    ''' Stores console messages through WriteConsoleLog under the UPDATE_SERVICE tag with the
    ''' current epoch time.
    ''' </summary>
    Private Sub ConsoleLog(Stringa As String)
        WriteConsoleLog(Stringa, UPDATE_SERVICE, ManagementDate.DateTimeToEpoch(Now))
    End Sub

    ''' <summary>
    ''' Runs the approval pass over every computer from GetComputer(EMPTY, True). Before each
    ''' computer it checks that a MASS entry exists in TAB_VAR_SERV, so removing that entry
    ''' elsewhere stops the loop. Returns False only when there are no computers; otherwise it
    ''' returns True, including after an interruption.
    ''' </summary>
    Public Function MassApproval()

        Dim id_packages As List(Of String)
        Dim Computers = GetComputer(EMPTY, True)

        If Computers Is Nothing OrElse Computers.Length = 0 Then
            ConsoleLog(Now & EXCEPTION_COMPUTER_NOT_PRESENT)
            RemoveTabVar(TAB_VAR_SERV, MASS, THREAD_0)
            MassApproval = False
            Exit Function
        End If
        ' A true first value of APPROVE_SW_ANN selects GetSoftwareNotApproved with
        ' ChangeApprovedSoftware; a false value selects the T variants.
        Dim approvalSw = GetTabVar(TAB_VAR_SERV, APPROVE_SW_ANN, Nothing, Nothing, THREAD_0)
        Dim countedC = 0
        If GetTabVar(TAB_VAR_SERV, PROGRESS_INDEX_APP_SW, Nothing, Nothing, THREAD_0).Count = 0 Then
            AddTabVar(TAB_VAR_SERV, PROGRESS_INDEX_APP_SW, 0)
        End If

        Console.WriteLine(Now & STARTING_SW_APPROVAL)
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, STARTING_SW_APPROVAL, 0)
        For j As Integer = 0 To Computers.Count - 1
            If GetTabVar(TAB_VAR_SERV, MASS, Nothing, Nothing, THREAD_0).Count = 0 Then
                Console.WriteLine(Now & EXCEPTION_TABVAR_INTERRUPT)
                Logger.Log(Logger.ErrorLevel.LOG_DEBUG, EXCEPTION_TABVAR_INTERRUPT, 0)
                RemoveTabVar(TAB_VAR_SERV, MASS, SAFE_END_Thread)
                Exit For
            End If
            If approvalSw IsNot Nothing Then
                If CBool(approvalSw(0).Value) Then
                    id_packages = GetSoftwareNotApproved(Computers(j).Id)
                Else
                    id_packages = GetSoftwareNotApprovedT(Computers(j).Id)
                End If
            End If
            For Each id_package In id_packages
                If approvalSw IsNot Nothing Then
                    If CBool(approvalSw(0).Value) Then
                        ' Each package is sent twice, as the plain id and then with Removed =
                        ' True. With ForzaA = 1 the callee's update branch cannot run, so this
                        ' pass can only insert missing rows.
                        ChangeApprovedSoftware(Computers(j), id_package, 1, False)
                        ChangeApprovedSoftware(Computers(j), id_package, 1, True)
                    Else
                        ChangeApprovedSoftwareT(Computers(j), id_package, 1, False)
                        ChangeApprovedSoftwareT(Computers(j), id_package, 1, True)
                    End If
                End If
            Next
            ' The counter is printed before it is incremented, so it runs from 0 to Count - 1,
            ' matching the last index shown after LIST_REFERENCE.
            Console.WriteLine(Now & EXCEPTION_COMPUTER_COUNTER & CStr(countedC) & LIST_REFERENCE & CStr(Computers.Count - 1))
            Logger.Log(Logger.ErrorLevel.LOG_DEBUG, EXCEPTION_COMPUTER_COUNTER & CStr(countedC) & LIST_REFERENCE & CStr(Computers.Count - 1), 0)
            countedC += 1
            ' The percentage is truncated by Int: after 3 of 8 computers, 3 / 8 * 100 = 37.5
            ' becomes 37, and the last computer gives exactly 100.
            UpdateTabVar(TAB_VAR_SERV, PROGRESS_INDEX_APP_SW, Int((countedC / Computers.Count) * 100), THREAD_0)
            ProgressBarReportSoftware = Int((countedC / Computers.Count) * 100)
        Next
        ' Exit For also lands here, so an interrupted run still logs SUCCESSFUL_SW_APPROVAL and
        ' returns True.
        RemoveTabVar(TAB_VAR_SERV, MASS, SAFE_END_Thread)
        Console.WriteLine(Now & SUCCESSFUL_SW_APPROVAL)
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, SUCCESSFUL_SW_APPROVAL, 0)
        MassApproval = True
    End Function

    ''' <summary>
    ''' Single-id form of ChangeApprovedSoftware: id_software is used as given instead of being
    ''' expanded by ProcessX. The lookup, insert and update conditions, counter deltas and return
    ''' rule are the same.
    ''' </summary>
    Function ChangeApprovedSoftwareT(computer As Object, id_software As Object, Optional ForzaA As Object = Nothing, Optional Removed As Object = False)
        Dim Connessione = GetConnessione()
        If Connessione.State <> ConnectionState.Open Then
            Connessione.Close()
            Connessione.Open()
        End If
        If Connessione.State = ConnectionState.Connecting Then
            Thread.Sleep(10000)
        End If
        Dim trovatosw As Object = Nothing
        Dim sRem As String = Nothing

        If Removed = True Then

            sRem = NOT_OPERATOR

        End If
        Dim selectQuery As String = [SELECT] & C_ID + F_COMPUTER_HAS_SOFTWARE + WHERE & COMPUTER_ID & EQUAL & computer.Id & [AND] & SOFTWARE_ID & EQUAL & sRem & Escape(id_software) & [AND] & ITAssetTool.Parser.REMOVED & EQUAL & BL_NO + AutoCloseStringa

        Using dr = QueryReaderStart(selectQuery)
            While dr.Read
                trovatosw = dr(CAPITAL_ID)
            End While
        End Using

        Try

            If trovatosw = 0 AndAlso ForzaA <> FALSE_VALUE Then

                If Connessione.State <> ConnectionState.Open Then
                    Connessione.Close()
                    Connessione.Open()
                End If
                If Connessione.State = ConnectionState.Connecting Then
                    Thread.Sleep(10000)
                End If

                Dim parameters As New List(Of DbParameter)

                AddParameters(parameters, New Dictionary(Of String, Object) From {
                    {COMPUTER_ID, computer.Id},
                    {SOFTWARE_ID, sRem & id_software},
                    {APPROVATO, BL_NO},
                    {DATAORA, ManagementDate.DateTimeToEpoch(Now)}
                })

                If Query(INS_COMPUTER_HAS_SW, parameters.ToArray) Is Nothing Then Return False
                Logger.Log(Logger.ErrorLevel.LOG_DEBUG, SOFTWARE_CHANGED & computer.Id & WithParam & id_software, 0)
                UpdateNotApproved(computer.Hostname, -1)
                Connessione.Close()

            End If

            If trovatosw > 0 AndAlso ForzaA <> 1 Then

                If Connessione.State <> ConnectionState.Open Then
                    Connessione.Close()
                    Connessione.Open()
                End If
                If Connessione.State = ConnectionState.Connecting Then
                    Thread.Sleep(10000)
                End If

                If Query(UP_COMPUTER_HAS_SW & COMPUTER_ID & EQUAL & computer.Id & [AND] & SOFTWARE_ID & EQUAL & sRem & Escape(id_software) & AutoCloseStringa) Is Nothing Then Return False
                Logger.Log(Logger.ErrorLevel.LOG_DEBUG, REAPPROVED & computer.Id & WithParam & id_software, 0)
                UpdateNotApproved(computer.Hostname, 1)
                Connessione.Close()

            End If

        Catch ex As Exception

            MsgBox(ERROR_NO_SW_ASSOCIANDO)
            Logger.Log(Logger.ErrorLevel.LOG_DEBUG, CENTRAL_ERROR_UPDATE_SOFTWARE & computer.Id & WithParam & id_software, 0)
            Return False

        End Try
        If trovatosw Is Nothing Then

            ChangeApprovedSoftwareT = False
        Else
            ChangeApprovedSoftwareT = True
        End If
    End Function

    ''' <summary>
    ''' Executes queryText on the shared connection and wraps multi-statement text in a transaction
    ''' written into the SQL itself. On failure it writes to the console, closes the connection and
    ''' rethrows, so callers must handle the exception.
    ''' </summary>
    Private Sub FastUpdate(ByVal queryText As String)
        Thread.Sleep(200)
        Dim query1 = ""
        Dim Connessione As DbConnection
        Connessione = GetConnessione()
        If Connessione.State <> ConnectionState.Open Then
            Connessione.Close()
            Connessione.Open()
        End If
        ' Makes up to 11 passes (0 To 10) to reach Open. Each pass closes and reopens the
        ' connection and waits 5 seconds twice while it reports Connecting. It stops as soon as
        ' the state is Open; if it never is, the command below fails inside the Try.
        For i = 0 To 10
            If Connessione.State = ConnectionState.Open Then
                Exit For
            End If
            If Connessione.State <> ConnectionState.Open Then
                Connessione.Close()
                Connessione.Open()
            End If
            If Connessione.State = ConnectionState.Connecting Then
                Thread.Sleep(5000)
            End If
            If Connessione.State = ConnectionState.Connecting Then
                Thread.Sleep(5000)
            End If
            If Connessione.State <> ConnectionState.Open Then
                Connessione.Close()
                Connessione.Open()
            End If
        Next

        Try

            Using FastQuery = Connessione.CreateCommand

                ' The split only detects whether a semicolon is present; the text itself is sent
                ' unsplit. Even a single trailing semicolon gives two pieces and takes the
                ' transaction path.
                Dim listStr = Trim(queryText).ToString.Split(";")
                If listStr.Length > 1 Then
                    If Not Is_MSSQL Then
                        query1 = "BEGIN" & SPACE & "TRANSACTION;" & SPACE
                        query1 = query1 & queryText
                        query1 = query1 & "; COMMIT;"
                        FastQuery.CommandText = query1
                        FastQuery.ExecuteNonQuery()
                        FastQuery.Dispose()
                    Else
                        Try
                            ' The MSSQL form wraps the text in begin tran / commit tran. After a
                            ' first failure it waits 1 second, reopens the connection if needed
                            ' and retries once. A second failure logs the query and the first
                            ' exception, then rethrows.
                            query1 = "begin tran;" & vbNewLine
                            query1 = query1 & queryText
                            query1 = query1 & " commit tran"
                            FastQuery.CommandText = query1
                            FastQuery.ExecuteNonQuery()
                            FastQuery.Dispose()
                        Catch ex As Exception
                            Thread.Sleep(1000)
                            Console.WriteLine(Now & " -- -- ERRORE TRANSAZIONE ")
                            Try
                                If Connessione.State <> ConnectionState.Open Then
                                    Connessione.Close()
                                    Connessione.Open()
                                End If
                                FastQuery.CommandText = query1
                                FastQuery.ExecuteNonQuery()
                                FastQuery.Dispose()
                                Console.WriteLine(Now & " -- -- PRIMA CHIUSA")
                            Catch ex1 As Exception
                                Console.WriteLine(Now & " -- -- ERRORE TRANSAZIONE DEFINITIVA ")
                                Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "ERRORE: " & query1, 0)
                                Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "ERRORE: " & ex.ToString, 0)
                                Throw
                            End Try
                        End Try
                    End If
                Else

                    Try
                        ' A single statement goes through Query, and a Nothing result is turned
                        ' into a DataException carrying the query text.
                        Dim result = Query(queryText)
                        If result Is Nothing Then Throw New DataException(queryText)

                    Catch ex As Exception
                        Console.WriteLine("PREDEFINITA")
                        Throw
                    End Try

                End If
            End Using

        Catch ex As Exception

            Console.WriteLine(Now & " -- -- ERRORE TRANSAZIONE2 ")
            Connessione.Close()
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Splits SQL text at semicolons that lie outside single-quoted literals, and trims each piece.
    ''' A quote right after a backslash does not toggle the literal state, and a doubled quote
    ''' toggles twice, leaving the state unchanged. Example: UPDATE t SET a='x;y'; DELETE FROM t
    ''' gives two statements, the first still holding x;y. A trailing semicolon adds no empty piece,
    ''' but two semicolons in a row produce an empty string.
    ''' </summary>
    Private Function SplitQueries(query As String) As List(Of String)
        Dim results As New List(Of String)
        Dim buffer As New StringBuilder()
        Dim inString As Boolean = False
        Dim escaped As Boolean = False

        For Each c As Char In query
            If c = "'"c AndAlso Not escaped Then
                inString = Not inString
            End If

            If c = ";"c AndAlso Not inString Then
                results.Add(buffer.ToString().Trim())
                buffer.Clear()
            Else
                buffer.Append(c)
            End If

            escaped = (c = "\"c)
        Next

        If buffer.Length > 0 Then
            results.Add(buffer.ToString().Trim())
        End If

        Return results
    End Function

    ''' <summary>
    ''' Runs each non-blank statement from SplitQueries inside one DbTransaction; on MSSQL it also
    ''' sends begin tran and commit tran as text around them. Any failure rolls back and is written
    ''' to the console and log without being rethrown, so the caller cannot tell a commit from a
    ''' rollback. Finally closes the connection in every case.
    ''' </summary>
    Private Sub FastWrite(ByVal query As String)
        Dim Connessione As DbConnection = GetConnessione()
        If Connessione.State <> ConnectionState.Open Then
            Connessione.Open()
        End If

        Dim useMssql As Boolean = Is_MSSQL

        Using FastTransaction As DbTransaction = Connessione.BeginTransaction
            Try
                Using FastQuery = Connessione.CreateCommand

                    ' The command is enlisted in the transaction before any statement runs,
                    ' because the provider rejects commands on a connection with a pending local
                    ' transaction unless they are enlisted.
                    FastQuery.Transaction = FastTransaction
                    If useMssql Then
                        FastQuery.CommandText = "begin tran;"
                        FastQuery.ExecuteNonQuery()
                    End If
                    Dim SeqList = SplitQueries(query)

                    For Each singleQ In SeqList
                        If Not String.IsNullOrWhiteSpace(singleQ) Then
                            FastQuery.CommandText = singleQ.Trim()
                            FastQuery.ExecuteNonQuery()
                        End If
                    Next

                    If useMssql Then
                        FastQuery.CommandText = "commit tran"
                        FastQuery.ExecuteNonQuery()
                    End If
                    FastTransaction.Commit()
                End Using
            Catch ex As Exception
                FastTransaction.Rollback()
                Console.WriteLine(Now & " -- -- ERRORE TRANSAZIONE " & ex.Message)
                Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "ERRORE: " & ex.ToString, 0)
            Finally
                If Connessione.State = ConnectionState.Open Then Connessione.Close()
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Counts non-removed process rows with exactly this name, reading the count under the
    ''' CAPITAL_ID column. Returns True only for a count of 0. A read error prints ERR_UPDATING_SW
    ''' and returns False, so the process is then treated as already known.
    ''' </summary>
    Function IsNewProcess(NomeProcesso As String) As Boolean
        Dim query As String = [SELECT] & BIG_COUNT & Collapse & CAPITAL_ID & BrackCl & AS_COUNTER & F_PROCESS & WHERE & PROCESS_NAME & EQUAL & Escape(NomeProcesso) & [AND] & REMOVED & EQUAL & BL_NO & AutoCloseStringa
        Dim count As Integer = 0
        Dim isNew As Boolean = False
        Using Dr As DbDataReader = QueryReaderStart(query)
            Try

                While Dr.Read
                    count = Dr(CAPITAL_ID)
                End While
            Catch ex As Exception
                Console.WriteLine(Now & ERR_UPDATING_SW)
                Return False
            End Try
        End Using

        If count = 0 Then

            isNew = True

        End If
        Return isNew

    End Function

    ''' <summary>
    ''' Uses the same count check for software, requiring name, version and vendor to match
    ''' together, with no removed filter. A read error returns False without any message.
    ''' </summary>
    Function IsNewSoftware(Software As Software) As Boolean
        Dim query As String = [SELECT] & BIG_COUNT & Collapse & CAPITAL_ID & BrackCl & AS_COUNTER & F_SOFTWARE & WHERE & SOFTWARE_NAME & EQUAL & Escape(Software.NomeSoftware) & [AND] & VERSION & EQUAL & Escape(Software.VersioneSoftware) & [AND] & VENDOR & EQUAL & Escape(Software.Vendor) + AutoCloseStringa
        Dim count As Integer = 0
        Dim isNew As Boolean = False
        Using Dr As DbDataReader = QueryReaderStart(query)
            Try

                While Dr.Read
                    count = Dr(CAPITAL_ID)
                End While
            Catch ex As Exception
                Return False
            End Try
        End Using

        If count = 0 Then

            isNew = True

        End If
        Return isNew

    End Function

End Class
