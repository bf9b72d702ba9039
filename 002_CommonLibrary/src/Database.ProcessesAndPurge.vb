' Reports on processes, deletes old database rows and archive files, and erases every record of a
' single computer. SQL text is assembled by concatenating ur.ux calls and varies with Is_MSSQL.
' Query runs statements, and QueryReaderStart feeds the two report methods. The purge methods and
' EresePC share one routine: get the connection from GetConnessione, close and reopen it if it is
' not open, sleep ten seconds once if it is still Connecting, run the statements, close it if
' open, then log at info level. PurgeSOFTWARE, PurgeSyslog and PurgeSyslogPIUrecenti issue a
' statement only on MSSQL and return Nothing otherwise.
Imports System.Data.Common
Imports CommonLibrary.ITAssetTool.DataType

Partial Public Class Database

    Public Function GetNewProcess(Optional options As GetNewProcessOptions = Nothing) As List(Of ReportProcess)



        Dim Sql As String = ur.ux.A()
        Dim Fields As String = ur.ux.A()
        Dim Where As String
        Dim tails As String
        Dim heads As String


        ' Fields is reused three times: inside the date condition, the head and the tail. It must
        ' therefore be chosen before any of them is built.
        If Is_MSSQL = False Then
            Fields = ur.ux.Qd()
        Else
            Fields = ur.ux.QE()
        End If
        Where = ur.ux.A()

        ' The approval condition is chosen from options.Approved and starts the Where text.
        If options.Approved = True Then
            Where = ur.ux.Qe_2()
        ElseIf options.Approved = False Then
            Where = ur.ux.QF_1()
        End If

        ' When a date is given, its condition is appended after a joining fragment if an approval
        ' condition already exists. So Approved plus ProcessDate gives approval condition, joiner,
        ' Fields, then the date.
        If options.ProcessDate <> Nothing Then
            If Where.Length > 0 Then
                Where &= ur.ux.OM()
            End If
            Where &= Fields + ur.ux.Qf_2() + options.ProcessDate + ur.ux.aT()
        End If

        ' The opening fragment is prefixed only when Where holds non-blank text, so an unfiltered
        ' call sends heads directly followed by tails.
        If Where <> Nothing Then
            If Where.Trim.Length > 0 Then
                Where = ur.ux.Df() + Where
            End If
        End If
        tails = ur.ux.A()
        heads = ur.ux.A()


        If Is_MSSQL = True Then

            Dim head As String = ur.ux.QG()
            heads = ur.ux.Qg_2() + Fields + ur.ux.QH_1() + head + ur.ux.Qh_2()
            tails = ur.ux.QI_1() + Fields + ur.ux.Qi_2()

        Else
            Dim head As String = ur.ux.QJ()
            heads = ur.ux.Qj_2() + Fields + ur.ux.QH_1() + head + ur.ux.QK_1()
            tails = ur.ux.QI_1() + Fields + ur.ux.Qk_2()
        End If


        ' The final statement is always heads, then Where, then tails.
        Sql = heads + Where + tails


        Dim ListProcess As New List(Of ReportProcess)

        Using reader As DbDataReader = QueryReaderStart(Sql, Nothing)

            ' A reader of Nothing yields an empty list rather than an error.
            If reader Is Nothing Then
                Return ListProcess
            End If
            Do While reader.Read

                Try

                    ' Rows whose name column is empty are skipped.
                    If reader.Item(ur.ux.ap()).ToString.Length > 0 Then
                        Dim Approved As String = reader.Item(ur.ux.QL())

                        ' Any approval value other than the one returned by ur.ux.DN() is replaced
                        ' by ur.ux.kO() before CBool. CBool therefore only ever receives one of
                        ' those two values.
                        If Not Approved = ur.ux.DN() Then
                            Approved = ur.ux.kO()
                        End If

                        Dim rProcess As New ReportProcess(CStr(reader.Item(ur.ux.ap())), CLng(reader.Item(ur.ux.JX())), CInt(reader.Item(ur.ux.EI())), CStr(reader.Item(ur.ux.Ql_2())), CBool(Approved))
                        Dim Add As Boolean = True
                        ' Duplicates are judged by process name alone, so only the first row for
                        ' each name is kept.
                        For Each process As ReportProcess In ListProcess
                            If process.NameProcess = reader.Item(ur.ux.ap()) Then
                                Add = False
                                Exit For
                            End If
                        Next
                        If Add Then
                            ListProcess.Add(rProcess)

                        End If

                    End If
                Catch ex As Exception
                    ' A failing row is logged and shown in a message box, and the loop continues
                    ' with the next row.
                    Logger.Log(Logger.ErrorLevel.LOG_ERR, ex.ToString, 0)
                    MsgBox(ex.ToString)
                End Try
            Loop

        End Using

        Return ListProcess

    End Function

    Public Function GetPcOfProcess(Optional where As Object = Nothing, Optional order As Object = Nothing) As List(Of ReportPCProcess)
        Dim Sql As String
        Dim head As String = ur.ux.A()
        ' On MSSQL, where is treated as plain text. It is prefixed with ur.ux.Df(), every
        ' occurrence of ur.ux.ec() is replaced by the head text, and the head is embedded twice in
        ' the statement.
        If Is_MSSQL = True Then
            Dim newwhere As String = where
            head = ur.ux.QM()
            where = If(newwhere <> Nothing, ur.ux.Df() + newwhere.Replace(ur.ux.ec(), head), ur.ux.A())
            Sql = ur.ux.Qm_2() + head + ur.ux.QN_1() & where & ur.ux.Qn_2() & head & ur.ux.QO_1()

        Else
            head = ur.ux.Qd()
            Sql = ur.ux.Qo()
            If where <> Nothing Then
                ' Other engines use the same late-bound CallByName count test as the other readers
                ' before appending a filter built by ManagementDate.vk.
                If CallByName(CallByName(where, ur.ux.En(), CallType.Get), ur.ux.EO(), CallType.Get) > 0 Then
                    Sql &= ur.ux.Df() + ManagementDate.vk(where, Nothing, False)
                End If
            End If
            Sql &= ur.ux.QP_1()

        End If


        Dim ListProcess As New List(Of ReportPCProcess)

        Using reader As DbDataReader = QueryReaderStart(Sql, Nothing)

            If reader Is Nothing Then
                Return ListProcess
            End If
            Do While reader.Read

                Try

                    If reader.Item(ur.ux.ap()).ToString.Length > 0 Then


                        ' One ReportPCProcess is produced per row with a non-empty name. Unlike
                        ' GetNewProcess, names are not deduplicated.
                        Dim rProcess As New ReportPCProcess(CStr(reader.Item(ur.ux.ap())), CStr(reader.Item(ur.ux.ek())))

                        ListProcess.Add(rProcess)


                    End If
                Catch ex As Exception
                    Logger.Log(Logger.ErrorLevel.LOG_ERR, ex.ToString, 0)
                    MsgBox(ex.ToString)
                End Try
            Loop

        End Using

        Return ListProcess
    End Function

    ''' <summary>
    ''' The return type is undeclared, so the function returns the Object from the last Query it
    ''' ran, or Nothing if none ran. ProcessToKeep is concatenated into the SQL. Most MSSQL
    ''' statements use its negation, so 30 appears as -30, while the non-MSSQL statements use it
    ''' unchanged.
    ''' </summary>
    Public Function PurgeDb(ProcessToKeep, Table)
        PurgeDb = Nothing

        Dim dbConnection As DbConnection
        dbConnection = GetConnessione()

        ' Close is called before Open so that a connection in any non-open state is reset first.
        If dbConnection.State <> ConnectionState.Open Then
            dbConnection.Close()
            dbConnection.Open()
        End If
        ' The ten-second wait happens once, and the state is not checked again afterwards.
        If dbConnection.State = ConnectionState.Connecting Then
            System.Threading.Thread.Sleep(10000)
        End If
        ' Non-MSSQL handles two named tables with their own statements; every other table gets a
        ' generic statement.
        If Is_MSSQL = False Then
            If Table.ToString.ToUpper = ur.ux.Qp() Then
                PurgeDb = Query(ur.ux.QQ() & Table & ur.ux.Qq_2() & ProcessToKeep & ur.ux.QR_1())
            Else
                If Table.ToString.ToUpper = ur.ux.Qr() Then
                    PurgeDb = Query(ur.ux.QS_1() & Table & ur.ux.Qs_2() & Table & ur.ux.QT_1() & ProcessToKeep & ur.ux.Qt_2())
                Else
                    PurgeDb = Query(ur.ux.QQ() & Table & ur.ux.QU_1() & ProcessToKeep & ur.ux.QR_1())
                End If

            End If

        Else
            ' On MSSQL each named table is tested with a separate If. The nested chain below sends
            ' any table matching none of the six names to a generic statement.
            If Table.ToString.ToUpper = ur.ux.Qu() Then
                PurgeDb = Query(ur.ux.QV_1() & Table & ur.ux.Qv_2() & -ProcessToKeep)
            End If
            If Table.ToString.ToUpper = ur.ux.Qr() Then
                PurgeDb = Query(ur.ux.QW_1() & Table & ur.ux.Qw_2() & Table & ur.ux.QX_1() & ProcessToKeep & ur.ux.Qx_2() & Table & ur.ux.QY_1())
            End If
            If Table.ToString.ToUpper = ur.ux.Qy() Then
                PurgeDb = Query(ur.ux.QZ() & Table & ur.ux.Qz_2() & -ProcessToKeep & ur.ux.qA_1())
            End If
            If Table.ToString.ToUpper = ur.ux.qa() Then
                ' This table runs two statements, and only the second result is returned.
                Query(ur.ux.qB())
                PurgeDb = Query(ur.ux.qb_2())
            End If
            If Table.ToString.ToUpper = ur.ux.Qp() Then

                PurgeDb = Query(ur.ux.qC())
            End If
            If Table.ToString.ToUpper = ur.ux.eQ() Then
                PurgeDb = Query(ur.ux.qc_2() & -ProcessToKeep & ur.ux.qD_2())
            End If
            If Table.ToString.ToUpper <> ur.ux.Qu() Then
                If Table.ToString.ToUpper <> ur.ux.Qr() Then
                    If Table.ToString.ToUpper <> ur.ux.Qy() Then
                        If Table.ToString.ToUpper <> ur.ux.qa() Then
                            If Table.ToString.ToUpper <> ur.ux.Qp() Then
                                If Table.ToString.ToUpper <> ur.ux.eQ() Then
                                    PurgeDb = Query(ur.ux.QZ() & Table & ur.ux.qd_3() & -ProcessToKeep & ur.ux.qA_1())
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If


        If dbConnection.State = ConnectionState.Open Then
            dbConnection.Close()
        End If
        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qE_3() & Table, 0)
        Return PurgeDb
    End Function

    Public Function PurgeSOFTWARE(ProcessToKeep)
        PurgeSOFTWARE = Nothing

        Dim dbConnection As DbConnection
        dbConnection = GetConnessione()

        If dbConnection.State <> ConnectionState.Open Then
            dbConnection.Close()
            dbConnection.Open()
        End If
        If dbConnection.State = ConnectionState.Connecting Then
            System.Threading.Thread.Sleep(10000)
        End If
        If Is_MSSQL = True Then
            ' Only MSSQL runs the software purge; other engines still open and close the
            ' connection, log, and return Nothing.
            PurgeSOFTWARE = Query(ur.ux.qe_4())

        End If


        If dbConnection.State = ConnectionState.Open Then
            dbConnection.Close()
        End If
        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qF(), 0)
        Return PurgeSOFTWARE
    End Function

    Public Function PurgeArchive()
        PurgeArchive = Nothing
        Dim MonthKeep As Integer = 0
        Try
            ' The number of months to keep comes from the Value of the first GetTabVar result. Any
            ' exception, such as an empty result or a failed conversion, falls back to 12.
            MonthKeep = GetTabVar(ur.ux.qf_4(), ur.ux.qG_3(), Nothing, Nothing, ur.ux.A())(0).Value
        Catch ex As Exception
            MonthKeep = 12
        End Try
        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qg_4(), 0)
        For Each File As String In My.Computer.FileSystem.GetFiles(My.Application.Info.DirectoryPath + ur.ux.qH(), FileIO.SearchOption.SearchTopLevelOnly, ur.ux.qh_4())
            ' Only files whose path is exactly 22 characters longer than the archive folder prefix
            ' are considered. Relative to the end of that prefix, the day is read at offset 10,
            ' the month at 12 and the year at 14. A non-numeric part makes the implicit Integer
            ' conversion throw and ends the method.
            If File.Length - (My.Application.Info.DirectoryPath + ur.ux.qH()).Length = 22 Then
                year = File.Substring(14 + (My.Application.Info.DirectoryPath + ur.ux.qH()).Length, 4)
                month = File.Substring(12 + (My.Application.Info.DirectoryPath + ur.ux.qH()).Length, 2)
                day = File.Substring(10 + (My.Application.Info.DirectoryPath + ur.ux.qH()).Length, 2)
                ' In the same year, age is the current month minus the file month. Age above
                ' MonthKeep deletes the file; age equal to MonthKeep deletes it only when the file
                ' day is before today. With the default 12, a file from the current year is never
                ' deleted.
                If DateAndTime.Now.Year = year Then
                    If DateAndTime.Now.Month - month > MonthKeep Then
                        Try
                            My.Computer.FileSystem.DeleteFile(File)
                        Catch ex As Exception
                            Console.WriteLine(ex.Message)
                        End Try
                        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qI() & File, 0)
                    End If
                    If DateAndTime.Now.Month - month = MonthKeep Then
                        If day < DateAndTime.Now.Day Then
                            My.Computer.FileSystem.DeleteFile(File)
                            Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qI() & File, 0)
                        End If
                    End If
                End If
                ' For earlier years, age in months is 12 times the year difference plus current
                ' month minus file month. For example, a file from month 11 of the previous year
                ' with the current month 2 is 12 + 2 - 11 = 3 months old.
                If DateAndTime.Now.Year > year Then
                    If month > DateAndTime.Now.Month Then

                        If 12 * (DateAndTime.Now.Year - year) + DateAndTime.Now.Month - month > MonthKeep Then
                            My.Computer.FileSystem.DeleteFile(File)
                            Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qI() & File, 0)
                        End If
                        If 12 * (DateAndTime.Now.Year - year) + DateAndTime.Now.Month - month = MonthKeep Then
                            If day < DateAndTime.Now.Day Then
                                My.Computer.FileSystem.DeleteFile(File)
                                Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qI() & File, 0)
                            End If
                        End If

                    Else
                        If 12 * (DateAndTime.Now.Year - year) + DateAndTime.Now.Month - month > MonthKeep Then
                            My.Computer.FileSystem.DeleteFile(File)
                            Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qI() & File, 0)
                        End If
                        If 12 * (DateAndTime.Now.Year - year) + DateAndTime.Now.Month - month = MonthKeep Then
                            If day < DateAndTime.Now.Day Then
                                My.Computer.FileSystem.DeleteFile(File)
                                Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qI() & File, 0)
                            End If
                        End If
                    End If
                    ' This check repeats the above-MonthKeep deletion only if the file still
                    ' exists, so a file removed above is not deleted twice.
                    If 12 * (DateAndTime.Now.Year - year) + DateAndTime.Now.Month - month > MonthKeep AndAlso My.Computer.FileSystem.FileExists(File) Then
                        My.Computer.FileSystem.DeleteFile(File)
                        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qI() & File, 0)
                    End If

                End If
            End If

        Next

    End Function

    Public Function PurgeSyslogPIUrecenti(ProcessToKeep, Type)
        PurgeSyslogPIUrecenti = Nothing


        Dim dbConnection As DbConnection
        dbConnection = GetConnessione()

        If dbConnection.State <> ConnectionState.Open Then
            dbConnection.Close()
            dbConnection.Open()
        End If
        Dim ConditionType As String
        ConditionType = ur.ux.A()
        ' A non-empty Type adds a condition built from ur.ux.qi_4() and ur.ux.qJ_3(). Empty text
        ' leaves the statement unfiltered by type.
        If Type.ToString.Length > 0 Then
            ConditionType = ur.ux.qi_4() & Type.ToString & ur.ux.qJ_3()
        End If


        If dbConnection.State = ConnectionState.Connecting Then
            System.Threading.Thread.Sleep(10000)
        End If
        If Is_MSSQL = True Then

            ' ProcessToKeep is spliced in without negation, unlike most PurgeDb statements.
            PurgeSyslogPIUrecenti = Query(ur.ux.qj_4() & ProcessToKeep & ConditionType)
        End If

        If dbConnection.State = ConnectionState.Open Then
            dbConnection.Close()
        End If
        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qF(), 0)
        Return PurgeSyslogPIUrecenti
    End Function
    Public Function PurgeSyslog(ProcessToKeep, Type)
        PurgeSyslog = Nothing


        Dim dbConnection As DbConnection
        dbConnection = GetConnessione()

        If dbConnection.State <> ConnectionState.Open Then
            dbConnection.Close()
            dbConnection.Open()
        End If
        Dim ConditionType As String
        ConditionType = ur.ux.A()
        If Type.ToString.Length > 0 Then
            ' Same as PurgeSyslogPIUrecenti except for the fragments around Type and the statement
            ' head.
            ConditionType = ur.ux.qK() & Type & ur.ux.aT()
        End If


        If dbConnection.State = ConnectionState.Connecting Then
            System.Threading.Thread.Sleep(10000)
        End If
        If Is_MSSQL = True Then

            PurgeSyslog = Query(ur.ux.qk_4() & ProcessToKeep & ConditionType)
        End If


        If dbConnection.State = ConnectionState.Open Then
            dbConnection.Close()
        End If
        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qF(), 0)
        Return PurgeSyslog
    End Function
    Public Function EresePC(ComputerName As String)

        EresePC = Nothing

        Dim dbConnection As DbConnection
        dbConnection = GetConnessione()


        ' The computer is looked up by name, and only the first match's Id drives every delete. An
        ' empty result makes grid(0) throw before any statement runs.
        Dim grid As Computer() = GetComputer(ur.ux.qL_3() & ComputerName + ur.ux.aT(), False)

        If dbConnection.State <> ConnectionState.Open Then
            dbConnection.Close()
            dbConnection.Open()
        End If
        If dbConnection.State = ConnectionState.Connecting Then
            System.Threading.Thread.Sleep(10000)
        End If

        ' Nine statements run in a fixed order with the same Id. Only the result of the last one
        ' is returned; the earlier results are ignored.
        Query(ur.ux.ql_4() & CStr(grid(0).Id))

        Query(ur.ux.qM_3() & CStr(grid(0).Id))

        Query(ur.ux.qm_4() & CStr(grid(0).Id))

        Query(ur.ux.qN() & CStr(grid(0).Id))

        Query(ur.ux.qn_4() & CStr(grid(0).Id))

        Query(ur.ux.qO_3() & CStr(grid(0).Id))

        Query(ur.ux.qo_4() & CStr(grid(0).Id))

        Query(ur.ux.qP_3() & CStr(grid(0).Id))
        EresePC = Query(ur.ux.qp_4() & CStr(grid(0).Id))

        If dbConnection.State = ConnectionState.Open Then
            dbConnection.Close()
        End If

        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qQ_3() & ComputerName, 0)
        Return EresePC
    End Function

End Class
