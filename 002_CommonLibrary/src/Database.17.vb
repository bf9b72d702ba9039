Imports System.Data.Common
Imports CommonLibrary.ITAssetTool.DataType

Partial Public Class Database

    Public Function GetNewProcess(Optional options As GetNewProcessOptions = Nothing) As List(Of ReportProcess)



        Dim Sql As String = ur.ux.A()
        Dim Fields As String = ur.ux.A()
        Dim Where As String
        Dim tails As String
        Dim heads As String


        If Is_MSSQL = False Then
            Fields = ur.ux.Qd()
        Else
            Fields = ur.ux.QE()
        End If
        Where = ur.ux.A()

        If options.Approved = True Then
            Where = ur.ux.Qe()
        ElseIf options.Approved = False Then
            Where = ur.ux.QF()
        End If

        If options.ProcessDate <> Nothing Then
            If Where.Length > 0 Then
                Where &= ur.ux.OM()
            End If
            Where &= Fields + ur.ux.Qf() + options.ProcessDate + ur.ux.aT()
        End If

        If Where <> Nothing Then
            If Where.Trim.Length > 0 Then
                Dim temp As String = Where

                Where = ur.ux.Df() + temp
            End If
        End If
        tails = ur.ux.A()
        heads = ur.ux.A()


        If Is_MSSQL = True Then

            Dim head As String = ur.ux.QG()
            heads = ur.ux.Qg() + Fields + ur.ux.QH() + head + ur.ux.Qh()
            tails = ur.ux.QI() + Fields + ur.ux.Qi()

        Else
            Dim head As String = ur.ux.QJ()
            heads = ur.ux.Qj() + Fields + ur.ux.QH() + head + ur.ux.QK()
            tails = ur.ux.QI() + Fields + ur.ux.Qk()
        End If


        Sql = heads + Where + tails


        Dim ListFieldofTable As New ArrayList
        Dim ListProcess As New List(Of ReportProcess)

        Using reader As DbDataReader = QueryReaderStart(Sql, Nothing)

            If reader Is Nothing Then
                Return ListProcess
            End If
            Do While reader.Read

                Try

                    If reader.Item(ur.ux.ap()).ToString.Length > 0 Then
                        Dim Approved As String = reader.Item(ur.ux.QL())

                        If Not Approved = ur.ux.DN() Then
                            Approved = ur.ux.kO()
                        End If

                        Dim rProcess As New ReportProcess(CStr(reader.Item(ur.ux.ap())), CLng(reader.Item(ur.ux.JX())), CInt(reader.Item(ur.ux.EI())), CStr(reader.Item(ur.ux.Ql())), CBool(Approved))
                        Dim Add As Boolean = True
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
        If Is_MSSQL = True Then
            Dim newwhere As String = where
            head = ur.ux.QM()
            where = newwhere.ToString.Replace(ur.ux.ec(), head)
            Sql = ur.ux.Qm() + head + ur.ux.QN() & where & ur.ux.Qn() & head & ur.ux.QO()

        Else
            head = ur.ux.Qd()
            Sql = ur.ux.Qo()
            If where <> Nothing Then
                If CallByName(CallByName(where, ur.ux.En(), CallType.Get), ur.ux.EO(), CallType.Get) > 0 Then
                    Sql &= ur.ux.Df() + ManagementDate.vk(where, Nothing, False)
                End If
            End If
            Sql &= ur.ux.QP()

        End If


        Dim ListFieldofTable As New ArrayList
        Dim ListProcess As New List(Of ReportPCProcess)

        Using reader As DbDataReader = QueryReaderStart(Sql, Nothing)

            If reader Is Nothing Then
                Return ListProcess
            End If
            Do While reader.Read

                Try

                    If reader.Item(ur.ux.ap()).ToString.Length > 0 Then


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

    Public Function PurgeDb(ProcessToKeep, Table)
        PurgeDb = Nothing

        Dim dbConnection As DbConnection
        dbConnection = GetConnessione()

        If dbConnection.State <> ConnectionState.Open Then
            dbConnection.Close()
            dbConnection.Open()
        End If
        If dbConnection.State = ConnectionState.Connecting Then
            System.Threading.Thread.Sleep(10000)
        End If
        If Is_MSSQL = False Then
            If Table.ToString.ToUpper = ur.ux.Qp() Then
                PurgeDb = Query(ur.ux.QQ() & Table & ur.ux.Qq() & ProcessToKeep & ur.ux.QR())
            Else
                If Table.ToString.ToUpper = ur.ux.Qr() Then
                    PurgeDb = Query(ur.ux.QS() & Table & ur.ux.Qs() & Table & ur.ux.QT() & ProcessToKeep & ur.ux.Qt())
                Else
                    PurgeDb = Query(ur.ux.QQ() & Table & ur.ux.QU() & ProcessToKeep & ur.ux.QR())
                End If

            End If

        Else
            If Table.ToString.ToUpper = ur.ux.Qu() Then
                PurgeDb = Query(ur.ux.QV() & Table & ur.ux.Qv() & -ProcessToKeep)
            End If
            If Table.ToString.ToUpper = ur.ux.Qr() Then
                PurgeDb = Query(ur.ux.QW() & Table & ur.ux.Qw() & Table & ur.ux.QX() & ProcessToKeep & ur.ux.Qx() & Table & ur.ux.QY())
            End If
            If Table.ToString.ToUpper = ur.ux.Qy() Then
                PurgeDb = Query(ur.ux.QZ() & Table & ur.ux.Qz() & -ProcessToKeep & ur.ux.qA())
            End If
            If Table.ToString.ToUpper = ur.ux.qa() Then
                Dim DELETEALLFILECREDENTIALrecord As String = ur.ux.qB()
                Query(DELETEALLFILECREDENTIALrecord)
                PurgeDb = Query(ur.ux.qb())
            End If
            If Table.ToString.ToUpper = ur.ux.Qp() Then

                Dim DELETEALLCREDENTIALrecord As String = ur.ux.qC()
                PurgeDb = Query(DELETEALLCREDENTIALrecord)
            End If
            If Table.ToString.ToUpper = ur.ux.eQ() Then
                PurgeDb = Query(ur.ux.qc() & -ProcessToKeep & ur.ux.qD())
            End If
            If Table.ToString.ToUpper <> ur.ux.Qu() Then
                If Table.ToString.ToUpper <> ur.ux.Qr() Then
                    If Table.ToString.ToUpper <> ur.ux.Qy() Then
                        If Table.ToString.ToUpper <> ur.ux.qa() Then
                            If Table.ToString.ToUpper <> ur.ux.Qp() Then
                                If Table.ToString.ToUpper <> ur.ux.eQ() Then
                                    PurgeDb = Query(ur.ux.QZ() & Table & ur.ux.qd() & -ProcessToKeep & ur.ux.qA())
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
        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qE() & Table, 0)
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
            PurgeSOFTWARE = Query(ur.ux.qe())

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
            MonthKeep = GetTabVar(ur.ux.qf(), ur.ux.qG(), Nothing, Nothing, ur.ux.A())(0).Value
        Catch ex As Exception
            MonthKeep = 12
        End Try
        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qg(), 0)
        For Each File As String In My.Computer.FileSystem.GetFiles(My.Application.Info.DirectoryPath + ur.ux.qH(), FileIO.SearchOption.SearchTopLevelOnly, ur.ux.qh())
            If File.Length - (My.Application.Info.DirectoryPath + ur.ux.qH()).Length = 22 Then
                year = File.Substring(14 + (My.Application.Info.DirectoryPath + ur.ux.qH()).Length, 4)
                month = File.Substring(12 + (My.Application.Info.DirectoryPath + ur.ux.qH()).Length, 2)
                day = File.Substring(10 + (My.Application.Info.DirectoryPath + ur.ux.qH()).Length, 2)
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
                If DateAndTime.Now.Year > year Then
                    If month > DateAndTime.Now.Month Then

                        If month - DateAndTime.Now.Month > MonthKeep Then
                            My.Computer.FileSystem.DeleteFile(File)
                            Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qI() & File, 0)
                        End If
                        If month - DateAndTime.Now.Month = MonthKeep Then
                            If day < DateAndTime.Now.Day Then
                                My.Computer.FileSystem.DeleteFile(File)
                                Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qI() & File, 0)
                            End If
                        End If

                    Else
                        If DateAndTime.Now.Month - month > MonthKeep Then
                            My.Computer.FileSystem.DeleteFile(File)
                            Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qI() & File, 0)
                        End If
                        If DateAndTime.Now.Month - month = MonthKeep Then
                            If day < DateAndTime.Now.Day Then
                                My.Computer.FileSystem.DeleteFile(File)
                                Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qI() & File, 0)
                            End If
                        End If
                    End If
                    If 12 - DateAndTime.Now.Month - month > MonthKeep Then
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
        If Type.ToString.Length > 0 Then
            ConditionType = ur.ux.qi() & Type.ToString & ur.ux.qJ()
        End If


        If dbConnection.State = ConnectionState.Connecting Then
            System.Threading.Thread.Sleep(10000)
        End If
        If Is_MSSQL = True Then

            PurgeSyslogPIUrecenti = Query(ur.ux.qj() & ProcessToKeep & ConditionType)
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
            ConditionType = ur.ux.qK() & Type & ur.ux.aT()
        End If


        If dbConnection.State = ConnectionState.Connecting Then
            System.Threading.Thread.Sleep(10000)
        End If
        If Is_MSSQL = True Then

            PurgeSyslog = Query(ur.ux.qk() & ProcessToKeep & ConditionType)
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


        Dim grid As Computer() = GetComputer(ur.ux.qL() & ComputerName + ur.ux.aT(), False)

        If dbConnection.State <> ConnectionState.Open Then
            dbConnection.Close()
            dbConnection.Open()
        End If
        If dbConnection.State = ConnectionState.Connecting Then
            System.Threading.Thread.Sleep(10000)
        End If

        Query(ur.ux.ql() & CStr(grid(0).Id))

        Query(ur.ux.qM() & CStr(grid(0).Id))

        Query(ur.ux.qm() & CStr(grid(0).Id))

        Query(ur.ux.qN() & CStr(grid(0).Id))

        Query(ur.ux.qn() & CStr(grid(0).Id))

        Query(ur.ux.qO() & CStr(grid(0).Id))

        Query(ur.ux.qo() & CStr(grid(0).Id))

        Query(ur.ux.qP() & CStr(grid(0).Id))
        EresePC = Query(ur.ux.qp() & CStr(grid(0).Id))

        If dbConnection.State = ConnectionState.Open Then
            dbConnection.Close()
        End If

        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.qQ() & ComputerName, 0)
        Return EresePC
    End Function

End Class
