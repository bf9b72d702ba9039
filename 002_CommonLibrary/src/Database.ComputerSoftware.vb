' These methods of the Database class turn collected inventory data (dashboard entries, installed
' software, running processes and prebuilt syslog text) into SQL text, mostly by joining strings
' with values passed through Escape. They send the result in batches to FastWrite, or as single
' statements to Query. Existence checks come first, through AlreadyExist or the IsNew helpers, so
' that only missing rows are queued. The read side loads computers and user-association results
' row by row through QueryReaderStart. GetResulSAM and GetResultUserSAM each run a first pass over
' the user table, then call GetComputer or GetUser for every computer id they collect.
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports CommonLibrary.ITAssetTool.DataType

Partial Public Class Database

    ''' <summary>
    ''' AddDashboardIfNotExists
    ''' </summary>
    Public Sub AddDashboardIfNotExists(dashboardlist As IEnumerable(Of DASHBOARD))
        ' xreturn gathers every INSERT statement, each ending in a semicolon, so that the whole
        ' set goes out in one FastWrite call after the loop.
        Dim xreturn As String = String.Empty
        Dim tsNow As DateTime
        Dim dataUp As String = DateAndTime.Now.Date & " 00:00:00"
        tsNow = DateAndTime.Now
        Dim dataDw As String = tsNow.Date & " 23:59:59"
        Dim Id_Software As String = String.Empty
        Dim valueInserisciDetail As String = String.Empty
        Dim data = String.Empty
        Dim lastType As String = String.Empty
        For Each line In dashboardlist
            Try
                ' Each DETAIL line overwrites the fragment, so only the last DETAIL line in the
                ' list is kept. The fragment starts with a comma so that it can either follow the
                ' UPDATE text or, once Substring(1) strips the comma, serve as an INSERT column
                ' list.
                If line.Type = "DETAIL" Then
                    Id_Software = line.Id_Software
                    data = line.data
                    valueInserisciDetail = ",re_IdSoftware_details,re_nome_detail) VALUES('" & Escape(data) & "', '" & Escape(Id_Software) & "');"
                End If
                ' lastType ends up as the Type of the last line whose Id_Software is not empty. If
                ' Id_Software is Nothing, ToString throws, and the Catch below skips that line
                ' while the loop goes on.
                If line.Id_Software.ToString.Length > 0 Then
                    lastType = line.Type
                End If
                ' Statements for lines other than GROUPUPDATE are always appended, even when
                ' identical. A GROUPUPDATE statement is appended only if the exact same text is
                ' not already in the batch, so repeated group entries collapse to one insert.
                If line.Type <> "GROUPUPDATE" Then
                    xreturn = xreturn & "INSERT INTO dasboard(Id_Software,type,nome_update,[NEW],[UPDATE]) VALUES('" & Escape(line.Id_Software) & "', '" & Escape(line.Type) & "', '" & Escape(line.data) & "',0,0);"
                Else 'GROUPUP
                    If Not xreturn.Contains("INSERT INTO dasboard(Id_Software,type,nome_update,[NEW],[UPDATE]) VALUES('" & Escape(line.Id_Software) & "', '" & Escape(line.Type) & "', '" & Escape(line.data) & "',0,0);") Then
                        xreturn = xreturn & "INSERT INTO dasboard(Id_Software,type,nome_update,[NEW],[UPDATE]) VALUES('" & Escape(line.Id_Software) & "', '" & Escape(line.Type) & "', '" & Escape(line.data) & "',0,0);"
                    End If
                End If


            Catch ex As Exception
                ' The log records the batch as built so far, not the line that failed.
                Logger.Log(Logger.ErrorLevel.LOG_ERR, $"{Environment.NewLine}EXEPTION:{DateTime.Now}{"Error Query, query:" & xreturn} {ex.Message}", 0)
                Console.WriteLine(DateAndTime.Now & "Error Query in:" & xreturn & "   " & ex.Message) 'scrive nella console di visual studio il testo aggiungendo l'ora formattata (x evidenziare la riga del log)
            End Try

        Next

        ' Nothing is sent to the database when the loop produced no statement.
        If xreturn.ToString.Length > 0 Then
            'Se esiste gia un inserimento singolo di un software e lo stesso inserimento ma dal packet allora associa la detail dal packet a quella standard
            Dim querycheck As String
            querycheck = "UPDATE dasboard SET [Id_software]='" & Escape(lastType) & "',[NEW]='" & CStr(ManagementDate.DateTimeToEpoch(dataUp)) & "',[UPDATE]='" & CStr(ManagementDate.DateTimeToEpoch(dataDw)) & valueInserisciDetail

            If valueInserisciDetail.Length > 0 Then
                ' For example, the fragment ",re_IdSoftware_details,re_nome_detail) VALUES('a',
                ' 'b');" becomes "INSERT INTO dasboard_detail
                ' (re_IdSoftware_details,re_nome_detail) VALUES('a', 'b');".
                querycheck = "INSERT INTO dasboard_detail (" & valueInserisciDetail.Substring(1)
            End If
            ' The single detail or update statement goes through Query before the dashboard batch
            ' is written.
            Query(querycheck)
            FastWrite(xreturn)
        End If

    End Sub

    ''' <summary>
    ''' Today's software snapshot for a computer is found by matching Id_Computer, New set to the
    ''' epoch of today at midnight, and Update set to the epoch of the current time plus one day.
    ''' </summary>
    Public Sub AddSoftwareIfNotExists(Id_Computer As Long, data As Integer, SoftwareRecived As IEnumerable(Of Software), persistence As Boolean, SoftwareAdvance As Boolean)
        Dim ExistSw, xreturn As String
        xreturn = String.Empty 'reset xreturn each parse software
        ExistSw = String.Empty
        ' When persistence is off, rows are inserted only if no snapshot matches. When it is on, a
        ' matching snapshot is deleted and rebuilt from the received list.
        If Not persistence Then
            Dim ExistSwCount = AlreadyExist(TableList.SoftwarePc, "Id_Computer = @Id_Computer AND New = @New AND [Update] = @Update", New Dictionary(Of String, Object) From {{"Id_Computer", Id_Computer}, {"New", ManagementDate.DateTimeToEpoch(DateTime.Now.Date)}, {"Update", ManagementDate.DateTimeToEpoch(DateTime.Now.AddDays(1))}}, Nothing)

            If ExistSwCount = 0 Then
                For line As Integer = 0 To SoftwareRecived.Count - 1
                    ' The batch built so far is also passed in as an argument, and the text that
                    ' comes back is appended to it.
                    xreturn = xreturn & AddSoftware_PC(Id_Computer, SoftwareRecived(line), data, xreturn, SoftwareAdvance)
                Next
            End If
        Else
            Dim ExistSwCount = AlreadyExist(TableList.SoftwarePc, "Id_Computer = @Id_Computer AND New = @New AND [Update] = @Update", New Dictionary(Of String, Object) From {{"Id_Computer", Id_Computer}, {"New", ManagementDate.DateTimeToEpoch(DateTime.Now.Date)}, {"Update", ManagementDate.DateTimeToEpoch(DateTime.Now.AddDays(1))}}, Nothing)
            'conta e inserisce se è 0
            If ExistSwCount = 0 Then
                If ExistSwCount = 0 Then
                    For line As Integer = 0 To SoftwareRecived.Count - 1
                        xreturn = xreturn & AddSoftware_PC(Id_Computer, SoftwareRecived(line), data, xreturn, SoftwareAdvance)
                    Next
                End If
            Else
                ' The DELETE uses the same three values as the count above and runs at once
                ' through Query, while the replacement inserts wait for the FastWrite call below.
                Query("DELETE FROM software_pc Where Id_Computer='" & Id_Computer & "' and New='" & ManagementDate.DateTimeToEpoch(DateTime.Now.Date) & "' and [Update]='" & ManagementDate.DateTimeToEpoch(DateTime.Now.AddDays(1)) & "'")
                ' If building one statement fails, the loop stops, but the statements built before
                ' the failure are still written at the end.
                Try
                    For line As Integer = 0 To SoftwareRecived.Count - 1
                        xreturn = xreturn & AddSoftware_PC(Id_Computer, SoftwareRecived(line), data, xreturn, SoftwareAdvance)
                    Next
                Catch ex As Exception
                    Console.WriteLine(DateAndTime.Now & "Error Query insert softwares")
                End Try
            End If
        End If
        ' FastWrite is called here even when xreturn is empty.
        FastWrite(xreturn)
    End Sub

    Public Sub AddSoftwareAndProcessIfNotExists(data As Integer, Id_Computer As Long, SoftwareRecived As IEnumerable(Of Software), ProcessRecived As List(Of IATProcess))

        Dim SoftwareString = New Text.StringBuilder
        ' One dictionary is reused for every item; its three keys are overwritten each time, so it
        ' always holds the values of the current software.
        Dim map As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
        For Each line In SoftwareRecived
            ' An entry is skipped when its name, its version or its vendor contains "Microsoft
            ' Visual C++ ", with the trailing space.
            If Not line.NomeSoftware.Contains("Microsoft Visual C++ ") AndAlso Not line.VersioneSoftware.Contains("Microsoft Visual C++ ") AndAlso Not line.Vendor.Contains("Microsoft Visual C++ ") Then

                map("NomeSoftware") = line.NomeSoftware
                map("VersioneSoftware") = line.VersioneSoftware
                map("Vendor") = line.Vendor
                ' The PrimaryCow.Software condition is filled from the three mapped values, and
                ' only software not yet stored moves on.
                Dim isSoftwareExist = CInt(AlreadyExist(TableList.Software, PrimaryCow.Software, map, Nothing))
                If isSoftwareExist <= 0 Then
                    ' A failure in AddSoftware or IsNewSoftware silently drops that single
                    ' software item.
                    Try
                        Dim querySoftware As String = AddSoftware(Id_Computer, line, data, String.Empty)
                        ' The text-containment check stops duplicate entries in the received list
                        ' from queuing the same statement twice.
                        If IsNewSoftware(line) AndAlso Not SoftwareString.ToString.Contains(querySoftware) Then
                            SoftwareString.Append(querySoftware)
                        End If
                    Catch ex As Exception
                    End Try

                End If
            End If
        Next

        ' Every received process gets an AddProcess statement, with no duplicate check.
        For Each line In ProcessRecived
            SoftwareString.Append(AddProcess(Id_Computer, line, data))
        Next
        'APPROVAZIONE PROCESS
        For Each line In ProcessRecived
            ' IsNewProcess is asked before the batch is written, so the process rows queued above
            ' are not yet stored when it runs.
            If IsNewProcess(line.NameProcess) Then
                SoftwareString.Append(AddProcessApproved(Id_Computer, line, data))
            End If

        Next
        Try
            ' The batch is written in a fixed order: software inserts first, then process rows,
            ' then approvals.
            If SoftwareString.Length > 0 Then FastWrite(SoftwareString.ToString)
        Catch ex As Exception
            Console.WriteLine(DateAndTime.Now & "Error Query insert Process & SW" & ex.Message)
        End Try
    End Sub

    Public Sub AddSyslogFile(query As String)
        Try
            ' The query is written exactly as given; a failure is only printed to the console.
            FastWrite(query)
        Catch ex As Exception
            Console.WriteLine(DateAndTime.Now & "Error Query insert Syslog")
        End Try
    End Sub

    ''' <summary>
    ''' AddProcess
    ''' </summary>
    Public Function AddProcess(Id_Computer As Long, process As IATProcess, DatePC As Integer) As String
        ' Name and memory are escaped here, then passed to the overload that takes plain values.
        Return AddProcess(Id_Computer, Escape(process.NameProcess), Escape(process.MemoryProcess), DatePC)
    End Function

    ''' <summary>
    ''' AddProcessApproved
    ''' </summary>
    Public Function AddProcessApproved(Id_Computer As Long, process As IATProcess, DatePC As Integer) As String
        ' This escapes the same two fields as AddProcess, then delegates to the approval overload.
        Return AddProcessApproved(Id_Computer, Escape(process.NameProcess), Escape(process.MemoryProcess), DatePC)
    End Function

    ''' <summary> 
    ''' GetComputer
    ''' </summary>
    Public Function GetComputer(Optional where As String = Nothing, Optional OnlyEnable As Boolean = True) As Computer()
        Dim query As String = "SELECT * FROM computer "
        ' In VB string comparison, Nothing equals an empty string, so Nothing and "" both count as
        ' no filter.
        If where <> Nothing AndAlso where.Trim.Length > 0 Then query &= " WHERE " & ManagementDate.esp(where, Nothing, False)
        If OnlyEnable AndAlso where <> Nothing Then query &= " AND DeleteDate == """""
        If OnlyEnable AndAlso where = Nothing Then query &= " WHERE DeleteDate == """""
        ' The ORDER BY is added only if the query text does not already contain it, so it is never
        ' doubled.
        If Not query.Contains(" ORDER BY changestamp") Then query &= " ORDER BY changestamp"


        Dim lst As New ArrayList, c As Computer = Nothing

        Using dr As DbDataReader = QueryReaderStart(query, Nothing)
            Try
                While dr.Read
                    Dim enableHCI As String = CStr(False)
                    Dim server As String = String.Empty
                    Dim session As String = String.Empty
                    ' HCI fields are read only when enableHCI has three or more characters as an
                    ' integer. For example, 100 gives "100", length 3, so the fields are read,
                    ' while 1 gives "1", so they fall back to the defaults.
                    Dim p As Integer = CInt(dr("enableHCI").ToString)
                    If p.ToString.Length > 2 Then
                        enableHCI = dr("limitTimeRemoteControl").ToString
                        server = dr("HCIServerSelected").ToString
                        session = dr("AESKeySession").ToString
                    Else
                        p = 0
                        enableHCI = CStr(False)
                        server = String.Empty
                    End If


                    ' A computer with a blank pass or a blank ChangeDatePass is built with an
                    ' empty password and a zero TimeSpan. Otherwise the trimmed pass and the
                    ' stored ChangeDatePass are used.
                    If dr("pass").ToString.Trim.Length = 0 OrElse dr("ChangeDatePass").ToString.Trim.Length = 0 Then
                        c = New Computer(dr("ComputerName"), String.Empty, dr("domain"), dr("manufacturer"), dr("model"), dr("PhysicalMemory"), dr("serialNumber").ToString, dr("IsInHCI").ToString, dr("versiontool").ToString, dr("Av").ToString, dr("SystemType").ToString, dr("versionTrayGLPI").ToString, dr("Office").ToString, dr("versionArc").ToString, dr("DatePc"), dr("PurchaseDate"), enableHCI, server, dr("id"), session, dr("macaddress").ToString, dr("ipaddress").ToString, dr("UltimaOraLogOn").ToString,
                                dr("PriorScan"), TimeSpan.Parse("00:00:00"))
                    Else
                        Try
                            c = New Computer(dr("ComputerName"), Trim(dr("pass")), dr("domain"), dr("manufacturer"), dr("model"), dr("PhysicalMemory"), dr("serialNumber").ToString, dr("IsInHCI").ToString, dr("versiontool").ToString, dr("Av").ToString, dr("SystemType").ToString, dr("versionTrayGLPI").ToString, dr("Office").ToString, dr("versionArc").ToString, dr("DatePc"), dr("PurchaseDate"), enableHCI, server, dr("id"), session, dr("macaddress").ToString, dr("ipaddress").ToString, dr("UltimaOraLogOn").ToString,
                                      dr("PriorScan"), dr("ChangeDatePass"))

                        Catch ex As Exception
                            Logger.Log(Logger.ErrorLevel.LOG_ERR, "EXCEPTION: GetComputer in " & query & vbCrLf & ex.Message, 0)
                            ' Only a failure in the password branch skips that one row. A failure
                            ' elsewhere in the loop goes to the outer Catch and ends the read, so
                            ' only the rows read before it are returned.
                            Continue While
                        End Try

                    End If
                    Try
                        lst.Add(c)
                    Catch ex As Exception
                        Logger.Log(Logger.ErrorLevel.LOG_ERR, "EXCEPTION: GetComputer in " & query & vbCrLf & ex.Message, 0)
                    End Try

                End While
            Catch ex As Exception
                ' After the message box, the computers loaded up to the failure are still
                ' returned.
                MsgBox("Error load pc from db")
                Logger.Log(Logger.ErrorLevel.LOG_ERR, "EXCEPTION: GetComputer in " & query & vbCrLf & ex.Message, 0)
            End Try
        End Using

        ' ArrayList.ToArray with the Computer type gives a typed Computer array.
        Return lst.ToArray(GetType(Computer))
    End Function


    ''' <summary>
    ''' Computer ids come from user rows where user_origin equals user_ass, and every user of those
    ''' computers is then loaded through GetUser.
    ''' </summary>
    Public Function GetResultUserSAM(Optional ByVal where As Object = Nothing) As List(Of IATUser)


        Dim query As String = "SELECT * FROM user "
        If where <> Nothing AndAlso where.Trim.Length > 0 Then query = query & " WHERE " & where


        Dim ret As New List(Of IATUser)
        Dim mem As New List(Of Integer)
        Using dr As DbDataReader = QueryReaderStart(query, Nothing)
            Try
                While dr.Read
                    ' mem keeps each qualifying computer id once, in the order first seen.
                    If dr("user_origin") = dr("user_ass") AndAlso Not mem.Contains(CInt(dr("Id_Computer"))) Then
                        mem.Add(CInt(dr("Id_Computer")))
                    End If
                End While
            Catch ex As Exception
                MsgBox("Error load user from db")
                Logger.Log(Logger.ErrorLevel.LOG_ERR, "EXCEPTION: GetResultUserSAM in " & query & vbCrLf & ex.Message, 0)
            End Try
        End Using

        For Each idComputer In mem
            Dim array() = GetUser("Where id_computer = " & idComputer & ";", Nothing, Nothing, Nothing)
            For Each user In array
                ' Contains relies on IATUser equality; a user already in the list is not added
                ' again and only prints ERROR.
                If Not ret.Contains(user) Then
                    ret.Add(user)
                Else
                    Console.WriteLine(DateAndTime.Now & ": ERROR")
                End If
            Next


        Next

        Return ret
    End Function

    Public Function GetResulSAM(Optional ByVal where As Object = Nothing) As List(Of Computer)


        Dim query As String = "SELECT * FROM user "
        If where <> Nothing AndAlso where.Trim.Length > 0 Then query = query & " WHERE " & where


        Dim ret As New List(Of Computer)
        ' memOrigin and memtwo are parallel lists: the same index pairs a computer id with the
        ' user_ass of its matching row. Duplicate ids are kept.
        Dim memOrigin As New List(Of Integer) 'conterra tutte le relazioni 1 a 1 di user e id_computer
        Dim memone As New List(Of Integer)
        Dim memtwo As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query, Nothing)
            Try
                While dr.Read
                    If dr("user_origin") = dr("user_ass") Then

                        memOrigin.Add(dr("Id_Computer"))
                        memtwo.Add(dr("user_ass"))
                    End If
                End While
            Catch ex As Exception
                MsgBox("Error load pc from db")
                Logger.Log(Logger.ErrorLevel.LOG_ERR, "EXCEPTION: GetResulSAM in " & query & vbCrLf & ex.Message, 0)
            End Try
        End Using

        Dim index = 0

        ' index walks memtwo in step with memOrigin, and it advances after every id, including one
        ' whose query failed.
        For Each idComputer In memOrigin
            query = "SELECT user_ass,Id_Computer FROM user where id_computer = " & idComputer & ";"
            Dim control As Boolean = False
            'passiamo in rassegna tutti gli utenti associati nella macchina
            Using dr As DbDataReader = QueryReaderStart(query, Nothing)
                Try
                    While dr.Read
                        ' control becomes True if any user assigned to that computer equals the
                        ' user_ass recorded for that index.
                        If dr("user_ass") = memtwo(index) Then
                            control = True
                        End If
                    End While
                    If control = True Then
                        memone.Add(CInt(idComputer))
                    End If
                Catch ex As Exception
                    MsgBox("Error load pc from db")
                    Logger.Log(Logger.ErrorLevel.LOG_ERR, "EXCEPTION: GetResulSAM in " & query & vbCrLf & ex.Message, 0)
                End Try
            End Using
            index += 1
        Next
        For Each idComputer In memone
            ' OnlyEnable is True here, so computers with a DeleteDate are left out of the result.
            Dim array() = GetComputer("Where id = " & idComputer & ";", True)
            For Each user In array
                ' A computer can qualify more than once; Contains, using Computer equality, keeps
                ' the repeats out of ret.
                If Not ret.Contains(user) Then
                    ret.Add(user)
                Else
                    Console.WriteLine(DateAndTime.Now & ": ERROR")
                End If

            Next
        Next

        Return ret
    End Function


    ''' <summary>
    ''' GetSoftwareInstalled
    ''' </summary>
    Public Function GetSoftwareInstalled(id_software As Object, id_computer As Object) As Boolean
        Dim returnNew As Boolean = False
        ' Both ids are turned into text, escaped, and compared as quoted strings.
        Dim query As String = "SELECT * FROM software_pc WHERE Id_software='" & Escape(Convert.ToString(id_software)) & "' and id_computer='" & Escape(Convert.ToString(id_computer)) & "'"
        Using dr As DbDataReader = QueryReaderStart(query, Nothing)
            Try
                While dr.Read
                    ' One row is enough, so the loop exits after the first read.
                    returnNew = True
                    Exit While
                End While
            Catch ex As Exception
                ' On a read error the method shows a message and returns False.
                MsgBox("Error load software from db")
            End Try
        End Using
        Return returnNew

    End Function

    ''' <summary>
    ''' GetSoftwareInstalled_new
    ''' </summary>
    Public Function GetSoftwareInstalled_new(id_software As Object) As List(Of String)
        ' returnNew is set only after every row is read, so a read error returns Nothing instead
        ' of a partial list.
        Dim returnNew As List(Of String)
        Dim query As String = "SELECT NomeSoftware FROM software_pc WHERE Id_software='" & Escape(Convert.ToString(id_software)) & "'"
        Dim names As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query, Nothing)
            Try
                While dr.Read
                    names.Add(dr("NomeSoftware"))
                End While
                returnNew = names
            Catch ex As Exception
                MsgBox("Error load software from db")
            End Try
        End Using

        Return returnNew
    End Function

    Public Function GetSoftwareInstalled_newT(softwareName As Object) As List(Of String)
        Dim returnNew As List(Of String)
        ' LIKE with % on both sides matches any NomeSoftware that contains the given text; in
        ' SQLite it ignores ASCII case by default.
        Dim query As String = "SELECT NomeSoftware FROM software_pc WHERE NomeSoftware like '%" & Escape(softwareName) & "%'"
        Dim names As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query, Nothing)
            Try
                While dr.Read
                    names.Add(dr("NomeSoftware"))
                End While
                ' As in GetSoftwareInstalled_new, a read error leaves returnNew as Nothing.
                returnNew = names
            Catch ex As Exception
                MsgBox("Error load software from db")
            End Try
        End Using

        Return returnNew
    End Function

End Class
