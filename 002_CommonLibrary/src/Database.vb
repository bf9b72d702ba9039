' Keeps one shared connection wrapper per backend, either a local SQLite file or a SQL Server
' instance, and hands it out through GetInstance. The constructor picks the connection type,
' builds its connection string and derives pippa before trying to create the database. Writes go
' through Query, which opens, runs one non-query and closes on every call, or through FastWrite
' with SQL text built by concatenation and passed through Escape. Reads go through
' QueryReaderStart, which leaves the connection open for the returned reader until QueryReaderEnd.
' For SQL Server, testSelectedPort and WaitForSQLService probe the TCP port before work starts.
Imports CommonLibrary.ITAssetTool.DataType
Imports System.Data.Common
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Partial Public Class Database
    ''' <summary>
    ''' Only one of Connessione_ (SQLite) and Connessione2_ (SQL Server) is created by the
    ''' constructor; the other stays Nothing.
    ''' </summary>
    Private Connessione_ As DbConnection
    Private Connessione2_ As DbConnection
    Private SQLcommandQueryReader As DbCommand
    Private Path_ As String
    Private Path2_ As String
    Private MSSQL_parameters As IATConfig = Nothing
    Private AES As AES_Encryptor = New AES_Encryptor()
    Private Sql_password As String
    Private passwordLogin As String
    Private queueList As Queue = New Queue()
    ''' <summary>
    ''' Decides which connection GetConnessione returns. SetIsMSSQL can change it without creating
    ''' the matching connection.
    ''' </summary>
    Private DBType As DBTypes = DBTypes.SQLite
    ''' <summary>
    ''' Reader connection, cached on the first QueryReaderStart call and reused afterwards. It is
    ''' the same object Query opens and closes.
    ''' </summary>
    Private connessione As DbConnection
    Private tocco As String = ur.ux.Dg_2()
    Public pippa As String = ur.ux.A()
    Public ReadOnly DatabaseFilename As String = ur.ux.DH_1()
    Private Name_ As String
    Private Enabled_ As Boolean
    Private DHCPEnabled_ As String
    Private IPAddress_ As String
    Private IPSubnet_ As String
    Private MACAddress_ As String
    Private DefaultIPGateway_ As String
    ''' <summary>
    ''' When set, replaces the application startup folder as the place the SQLite file lives.
    ''' </summary>
    Private Shared DatabaseDirectory As String = Nothing
    Protected Shared instanceSqlite_ As Database = Nothing
    Protected Shared instanceMSSql_ As Database = Nothing
    Public Shared ProgressBarReportSoftware As Integer = 0
    ''' <summary>
    ''' Set to True by QueryReaderStart when the SQL Server port probe fails; nothing in this class
    ''' sets it back to False.
    ''' </summary>
    Public Shared SQLServerDown As Boolean = False

    Public Shared Sub TEST_SetDatabaseDirectory(directory As String)
        DatabaseDirectory = directory
    End Sub
    ''' <summary>
    ''' Clears both cached instances so the next GetInstance builds a new one. The old instances'
    ''' connections are not closed here.
    ''' </summary>
    Public Shared Sub TEST_ResetInstances()
        instanceMSSql_ = Nothing
        instanceSqlite_ = Nothing
    End Sub

    ''' <summary>
    ''' The where text is appended as given after the separator. If QueryReaderStart returns
    ''' Nothing, reader.Read throws inside the Try and the message box is shown.
    ''' </summary>
    Public Function TEST_GetPC(where As String) As Computer()
        Dim query_select = ur.ux.DF_1()
        If Not String.IsNullOrEmpty(where) Then
            query_select += ur.ux.Df() & where
        End If
        Dim ArrLog As New ArrayList
        Using reader = QueryReaderStart(query_select)
            Try
                While reader.Read()
                End While
            Catch ex As Exception
                MsgBox(ur.ux.DG())
            End Try
        End Using
        Return ArrLog.ToArray(GetType(Computer))
    End Function

    Public ReadOnly Property Is_MSSQL As Boolean
        Get
            If DBType = DBTypes.MSSQL Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Used only when building the SQLite path.
    ''' </summary>
    Private ReadOnly Property GetDbPath As String
        Get
            If DatabaseDirectory IsNot Nothing Then
                Return DatabaseDirectory
            Else
                Return System.Windows.Forms.Application.StartupPath
            End If
        End Get
    End Property

    Protected Sub New(Optional Is_MSSQLParam As Boolean = False, Optional MSSQL_parameters As IATConfig = Nothing)
        If Not Is_MSSQLParam Then
            Connessione_ = New System.Data.SQLite.SQLiteConnection()
            ' Path_ must be set before GetConnectionString runs, because the SQLite form of the
            ' string is built from it.
            Path_ = GetDbPath & ur.ux.CP() & DatabaseFilename
            Connessione_.ConnectionString = CStr(GetConnectionString(Nothing, Nothing, False))
            DBType = DBTypes.SQLite
        Else
            Connessione2_ = New System.Data.SqlClient.SqlConnection()
            ' For SQL Server, Path_ stays Nothing, and the string comes from the MSSQL_parameters
            ' fields.
            Connessione2_.ConnectionString = CStr(GetConnectionString(Nothing, MSSQL_parameters, Is_MSSQLParam))
            Me.MSSQL_parameters = MSSQL_parameters
            DBType = DBTypes.MSSQL
        End If
        ' pippa is built by chaining cerchio, linea, rombo and decypher, where each result feeds
        ' the next step. Reordering any step changes the final value.
        Dim segment As String = cerchio(ur.ux.Dh_2(), 1)
        Dim quoted As String = ur.ux.DI() & segment & ur.ux.DI()
        Dim prefix As String = rombo(linea(ur.ux.Di_2(), quoted, ur.ux.DJ()))
        segment = cerchio(ur.ux.Dj_2(), 9)
        Dim combined As String = prefix & segment & ur.ux.DI()
        pippa = decypher(combined & tocco)
        ' A failure here is reported but not rethrown, so the instance is still returned and
        ' cached by GetInstance. Interactive sessions get a message box; services get a critical
        ' log entry.
        Try
            CreateDbIfNotExists(MSSQL_parameters)
        Catch ex As Exception
            If Environment.UserInteractive Then
                MsgBox(ur.ux.DK_1() & ex.Message, MsgBoxStyle.Critical, ur.ux.an())
            Else
                Logger.Log(Logger.ErrorLevel.LOG_CRIT, ur.ux.Dk_2() & ex.ToString(), 0)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Swaps in one direction per call: if the DL text is present it becomes Dl_2, otherwise Dl_2
    ''' becomes DL. A Nothing argument throws on ToString.
    ''' </summary>
    Public Function rombo(var As Object) As String
        If var.ToString().Contains(ur.ux.DL()) Then
            var = var.ToString().Replace(ur.ux.DL(), ur.ux.Dl_2())
        Else
            var = var.ToString().Replace(ur.ux.Dl_2(), ur.ux.DL())
        End If
        Return CStr(var)
    End Function

    ''' <summary>
    ''' Splits on the letter o and picks a part by rounding (numero+2)/2. CInt rounds halves to
    ''' even: numero 1 gives 3/2=1.5, which rounds to part 2, and numero 9 gives 5.5, which rounds
    ''' to part 6. Too few parts raises an index error.
    ''' </summary>
    Public Function cerchio(var As Object, numero As Object) As String
        Dim parts As String() = var.ToString().Split("o"c)
        Dim index As Integer = CInt(numero + 2)
        Return parts(CInt(index / 2))
    End Function

    ''' <summary>
    ''' Worked case with var1 "a", var2 "b", var3 "c" and DM written as |: var3 differs from var1,
    ''' so "|b" is added; var2 differs from var1, so "|c" is added; the trailing separator gives
    ''' "a|b|c|". The comparisons are late-bound on Object.
    ''' </summary>
    Public Function linea(var1 As Object, var2 As Object, var3 As Object) As String
        Dim result As String = CStr(var1)
        If var3 <> var1 Then
            result = result & ur.ux.DM() & var2
        End If
        If var2 = var1 And var1 = var2 Then
            result &= ur.ux.Dm_2()
        Else
            result = result & ur.ux.DM() & var3
        End If
        Return result & ur.ux.DM()
    End Function

    ''' <summary>
    ''' After rombo, characters at odd 1-based positions move up one code and those at even
    ''' positions move down one, appended to ur.ux.A(). For example, "AB" becomes "BA". An
    ''' even-position result of 47 ('/') is replaced by Dl_2, and an odd-position result of 58 (':')
    ''' is replaced by DN.
    ''' </summary>
    Public Function decypher(to_cypher As String) As String
        to_cypher = rombo(to_cypher)
        Dim result As String = ur.ux.A()
        For i As Integer = 1 To Len(to_cypher)
            If Int(i / 2) = i / 2 Then
                If Asc(Mid(to_cypher, i, 1)) - 1 = 47 Then
                    result &= ur.ux.Dl_2()
                Else
                    result &= Chr(Asc(Mid(to_cypher, i, 1)) - 1)
                End If
            ElseIf Asc(Mid(to_cypher, i, 1)) + 1 = 58 Then
                result &= ur.ux.DN()
            Else
                result &= Chr(Asc(Mid(to_cypher, i, 1)) + 1)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Accepts "host,port" text and keeps only the part before the first comma. DNS lookup errors
    ''' are outside the Try and propagate to the caller. Only the first IPv4 address is tried, and a
    ''' successful TCP connect counts as reachable.
    ''' </summary>
    Public Shared Function testSelectedPort(host As String, port As Integer) As Boolean
        Dim result As Boolean
        Dim hostParts As String() = host.Split(","c)
        If hostParts.Length > 1 Then
            host = hostParts(0)
        End If
        If host.Trim().Length > 0 Then
            Dim addresses As IPAddress() = Dns.GetHostAddresses(host)
            Dim address As IPAddress = addresses.FirstOrDefault(Function(ip As IPAddress) ip.AddressFamily = AddressFamily.InterNetwork)
            If address Is Nothing Then
                result = False
            Else
                Dim client As New TcpClient(AddressFamily.InterNetwork)
                Try
                    client.ReceiveTimeout = 15000
                    client.SendTimeout = 15000
                    client.Connect(address, port)
                    client.Close()
                    result = True
                Catch ex As Exception
                    result = False
                End Try
            End If
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' The SQL Server instance is stored before the port check. A failed check therefore only logs,
    ''' and later calls return the cached instance without checking again. MSSQL_parameters is
    ''' passed only on the first call; later arguments are ignored.
    ''' </summary>
    Public Shared Function GetInstance(Optional Is_MSSQLParam As Boolean = False, Optional MSSQL_parameters As IATConfig = Nothing) As Database
        If Is_MSSQLParam Then
            If instanceMSSql_ Is Nothing Then
                instanceMSSql_ = New Database(Is_MSSQLParam, MSSQL_parameters)
                ' A named instance such as host\name is reduced to the host part before probing.
                Dim instanceParts As String() = MSSQL_parameters.MSSqlIstance.Split("\"c)
                If instanceParts.Length = 0 Then
                    Throw New ArgumentException(ur.ux.Dn_2(), ur.ux.[DO]())
                End If
                ' Three probes with 10000 ms between them, so a server that stays down delays
                ' startup by at least 30 seconds.
                If Not WaitForSQLService(instanceParts(0), CInt(MSSQL_parameters.SQLPort), 3, 10000) Then
                    Dim message As String = String.Format(ur.ux.Do_2(), MSSQL_parameters.SQLPort)
                    Console.WriteLine(String.Format(ur.ux.DP(), Now, message))
                    Logger.Log(Logger.ErrorLevel.LOG_CRIT, message, 0)
                End If
            End If
            Return instanceMSSql_
        Else
            If instanceSqlite_ Is Nothing Then
                instanceSqlite_ = New Database(False, Nothing)
            End If
            Return instanceSqlite_
        End If
    End Function

    ''' <summary>
    ''' Sleeps after every failed probe, including the last one, so maxRetries failures take at
    ''' least maxRetries × delay ms.
    ''' </summary>
    Private Shared Function WaitForSQLService(host As String, port As Integer, maxRetries As Integer, delay As Integer) As Boolean
        Dim hostParts As String() = host.Split("\"c)
        If hostParts.Count() > 0 Then
            host = hostParts(0)
        End If
        For attempt As Integer = 1 To maxRetries
            If testSelectedPort(host, port) Then
                Return True
            End If
            Thread.Sleep(delay)
        Next
        Return False
    End Function

    ''' <summary>
    ''' Replaces the aT delimiter, the same text AddTargetIfNotExists wraps around values, with
    ''' Dp_2, then trims. Nothing is returned unchanged.
    ''' </summary>
    Private Function Escape(str As String) As String
        If str Is Nothing Then
            Return str
        Else
            str = str.Replace(ur.ux.aT(), ur.ux.Dp_2())
            Return str.Trim()
        End If
    End Function

    ''' <summary>
    ''' Changes only DBType. If the matching connection was never constructed, GetConnessione then
    ''' returns Nothing.
    ''' </summary>
    Public Sub SetIsMSSQL(Is_MSSQLParam As Boolean)
        If Is_MSSQLParam Then
            DBType = DBTypes.MSSQL
        Else
            DBType = DBTypes.SQLite
        End If
    End Sub

    Public Function GetIsMSSQL() As Boolean
        Return Is_MSSQL
    End Function

    Private Function GetConnessione() As DbConnection
        If Not Is_MSSQL Then
            Return Connessione_
        Else
            Return Connessione2_
        End If
    End Function

    Private Function Query(query_string As String) As Object
        Return Query(query_string, Nothing)
    End Function

    ''' <summary>
    ''' Returns the affected row count, or Nothing on any error, which is swallowed here. Callers'
    ''' own Catch blocks therefore rarely run. Non-DbParameter values are named DQ plus the current
    ''' count, so the first is numbered 0 and the second 1. Nothing entries are skipped and take no
    ''' number.
    ''' </summary>
    Private Function Query(query_string As String, parameters As Object()) As Object
        Dim conn As DbConnection = GetConnessione()
        Dim affectedRows As Integer = -1
        Try
            If conn.State <> ConnectionState.Open Then
                conn.Open()
            End If
            Using command As DbCommand = conn.CreateCommand()
                command.CommandText = query_string
                command.Parameters.Clear()
                command.CommandTimeout = 120
                If parameters IsNot Nothing AndAlso parameters.Length > 0 Then
                    For Each param As Object In parameters
                        If param IsNot Nothing Then
                            If TypeOf param Is DbParameter Then
                                command.Parameters.Add(CType(param, DbParameter))
                            Else
                                Dim newParam As DbParameter = command.CreateParameter()
                                newParam.ParameterName = ur.ux.DQ() & CStr(command.Parameters.Count)
                                newParam.Value = param
                                command.Parameters.Add(newParam)
                            End If
                        End If
                    Next
                End If
                affectedRows = command.ExecuteNonQuery()
            End Using
            Return affectedRows
        Catch ex As Exception
            If Not ex.ToString().Contains(ur.ux.Dq_2()) Then
                Console.WriteLine(String.Format(ur.ux.DR_1(), Now, ex.Message))
            End If
            Return Nothing
        Finally
            ' The connection is closed even if it was already open on entry. Because
            ' QueryReaderStart reads through the same object, a Query call while a reader is open
            ' closes that reader's connection.
            If conn IsNot Nothing AndAlso conn.State = ConnectionState.Open Then
                conn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Starts from the SQLite form built from Path_ and AdditionalParams. For SQL Server it is
    ''' fully replaced. If MSSQL_parameters is Nothing, the exception is caught and the SQLite-form
    ''' string is returned. A SQLUser equal to Ck adds the extra options.
    ''' </summary>
    Private Function GetConnectionString(Optional AdditionalParams As String = Nothing, Optional MSSQL_parameters As IATConfig = Nothing, Optional Is_MSSQLParam As Boolean = False) As Object
        Dim connectionString As String = ur.ux.Dr() & Path_ & ur.ux.DS() & AdditionalParams
        If Is_MSSQLParam Then
            Dim extraOptions As String = ur.ux.A()
            Try
                If MSSQL_parameters.SQLUser = ur.ux.Ck() Then
                    extraOptions = ur.ux.Ds_2()
                End If
                connectionString = ur.ux.DT() & MSSQL_parameters.MSSqlIstance & ur.ux.Dt_2() & MSSQL_parameters.SQLPort & ur.ux.DU() & MSSQL_parameters.SQLUser & ur.ux.Du_2() & MSSQL_parameters.SQLPassword & ur.ux.DV() & extraOptions
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try
        End If
        Return connectionString
    End Function

    ''' <summary>
    ''' Closes Connessione_, the SQLite connection, which is the one QueryReaderStart reads through
    ''' on a SQLite instance.
    ''' </summary>
    Public Sub QueryReaderEnd()
        Connessione_.Close()
        SQLcommandQueryReader.Dispose()
    End Sub

    ''' <summary>
    ''' Always returns 0, whether or not the statement succeeded, since Query swallows errors.
    ''' </summary>
    Public Function RESET_MSSQL() As Object
        Query(ur.ux.Dv_2())
        Return 0
    End Function

    ''' <summary>
    ''' Makes up to three attempts, 10000 ms apart. The connection string is reassigned each time
    ''' the connection is found closed. The command is disposed on return, but the connection stays
    ''' open for the reader. Nothing is returned after the last failure.
    ''' </summary>
    Public Function QueryReaderStart(query_string As String, Optional parameters As Dictionary(Of String, Object) = Nothing) As DbDataReader
        Dim maxRetries As Integer = 3
        Dim retryDelay As Integer = 10000
        For attempt As Integer = 1 To maxRetries
            Try
                If connessione Is Nothing Then
                    connessione = GetConnessione()
                End If
                If connessione.State = ConnectionState.Closed Then
                    connessione.ConnectionString = CStr(If(Is_MSSQL, GetConnectionString(Nothing, MSSQL_parameters, True), GetConnectionString(Nothing, Nothing, False)))
                    connessione.Open()
                End If
                If connessione.State <> ConnectionState.Open Then
                    Throw New Exception(ur.ux.DW())
                End If
                ' The host is taken from DataSource before any comma. When the port is
                ' unreachable, the method returns at once without using its remaining attempts.
                If GetIsMSSQL() AndAlso Not WaitForSQLService(connessione.DataSource.Split(","c)(0), CInt(MSSQL_parameters.SQLPort), 3, 10000) Then
                    Logger.Log(Logger.ErrorLevel.LOG_CRIT, String.Format(ur.ux.Dw_2(), Now, MSSQL_parameters.SQLPort), 0)
                    SQLServerDown = True
                    Return Nothing
                End If
                Using command As DbCommand = connessione.CreateCommand()
                    command.CommandTimeout = 120
                    command.CommandText = query_string
                    If parameters IsNot Nothing AndAlso parameters.Count > 0 Then
                        command.Parameters.AddRange(parameters.Select(Function(pair As KeyValuePair(Of String, Object)) GetParameter(pair.Key, pair.Value)).ToArray())
                    End If
                    Return command.ExecuteReader()
                End Using
            Catch ex As Exception
                Logger.Log(Logger.ErrorLevel.LOG_WARNING, String.Format(ur.ux.DX(), attempt, maxRetries, ex.Message), 0)
                If attempt < maxRetries Then
                    Thread.Sleep(retryDelay)
                Else
                    Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.ux.Dx_2() & ex.ToString(), 0)
                End If
            End Try
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Always returns Nothing.
    ''' </summary>
    Public Function QueryReaderStartDebug(query_string As String, Optional parameters As Dictionary(Of String, Object) = Nothing) As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends one statement per name to a single batch. An empty list leaves sql empty, so nothing
    ''' is written. FastWrite errors are caught and printed with the batch text.
    ''' </summary>
    Public Sub DeleteConnected(ComputerNames As IEnumerable(Of String))
        Dim sql As String = ur.ux.A()
        For Each computerName As String In ComputerNames
            sql = sql & ur.ux.DY_1() & Escape(computerName) & ur.ux.Dy()
        Next
        Try
            If sql.ToString().Length > 0 Then
                FastWrite(sql)
            End If
        Catch ex As Exception
            Console.WriteLine(CStr(Now) & ur.ux.DZ() & sql)
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing query throws inside the Try and is printed rather than propagated.
    ''' </summary>
    Public Sub FastSecurityWrite(query As String)
        Try
            If query.ToString().Length > 0 Then
                FastWrite(query)
            End If
        Catch ex As Exception
            Console.WriteLine(CStr(Now) & ur.ux.Dz_2() & query)
        End Try
    End Sub

    Public Sub DeleteSAM(id As Integer)
        Dim sql As String = ur.ux.dA() & Escape(CStr(id)) & ur.ux.Dy()
        Try
            Query(sql)
        Catch ex As Exception
            Console.WriteLine(CStr(Now) & ur.ux.da_2() & sql)
        End Try
    End Sub

    Public Sub DeleteTargetSAM(id_sam As Integer)
        Dim sql As String = ur.ux.dB_2() & Escape(CStr(id_sam)) & ur.ux.Dy()
        Try
            Query(sql)
        Catch ex As Exception
            Console.WriteLine(CStr(Now) & ur.ux.db_3() & sql)
        End Try
    End Sub

    ''' <summary>
    ''' The delete for ID_sam is placed first, then one insert per target value, and all are sent in
    ''' one FastWrite. Count is read through late binding. Non-numeric values are wrapped in aT, and
    ''' OS selects which ID_software(0) property becomes the software id.
    ''' </summary>
    Public Sub AddTargetIfNotExists(ID_sam As Object, ID_software As Object, type As Object, lista_target As Object, OS As Object)
        Dim sql As String = ur.ux.A()
        sql = sql & ur.ux.dC_1() & Escape(CStr(ID_sam)) & ur.ux.dc()
        If CallByName(lista_target, ur.ux.ck_3(), CallType.Get) > 0 Then
            For Each target As KeyValuePair(Of Integer, List(Of String)) In lista_target
                Dim softwareId As String = ur.ux.A()
                Try
                    For Each targetValue As String In target.Value
                        If Not IsNumeric(targetValue) Then
                            targetValue = ur.ux.aT() & targetValue & ur.ux.aT()
                        End If
                        If OS = True Then
                            softwareId = ur.ux.aT() & CallByName(ID_software(0), ur.ux.dD(), CallType.Get) & ur.ux.aT()
                        Else
                            softwareId = ur.ux.aT() & CallByName(ID_software(0), ur.ux.dd_2(), CallType.Get) & ur.ux.aT()
                        End If
                        sql = sql & ur.ux.dE_1() & Escape(CStr(ID_sam)) & ur.ux.I() & softwareId & ur.ux.de() & Escape(CStr(type)) & ur.ux.dF_3() & targetValue & ur.ux.df_4()
                    Next
                Catch ex As Exception
                    Logger.Log(Logger.ErrorLevel.LOG_ERR, String.Format(ur.ux.dG_3(), Environment.NewLine, DateTime.Now, ur.ux.dg_4() & sql, ex.Message), 0)
                    Console.WriteLine(CStr(Now) & ur.ux.dH_3() & sql & ur.ux.DB() & ex.Message)
                End Try
            Next
        End If
        ' The delete prefix is added before the count check, so with no targets the delete alone
        ' is still sent when the text is longer than one character.
        If sql.ToString().Length > 1 Then
            FastWrite(sql)
        End If
    End Sub

    ''' <summary>
    ''' Sends the same delete that AddTargetIfNotExists puts at the start of its batch.
    ''' </summary>
    Public Sub RemoveAllTarget(ID_sam As Object, ID_software As Object)
        Dim sql As String = ur.ux.dC_1() & Escape(CStr(ID_sam)) & ur.ux.dc()
        Query(sql)
    End Sub

    Public Sub RemoveSyslogConfig(Description As String)
        Dim sql As String = ur.ux.dh() & Escape(Description) & ur.ux.dc()
        Query(sql)
    End Sub

    Public Sub RemoveSyslogConfig_DescGroup(Description As String, idGroup As String)
        ' The description and group id are both passed through Escape before being concatenated.
        Dim sql As String = ur.ux.dh() & Escape(Description) & ur.ux.dI_3() & Escape(idGroup) & ur.ux.Dy()
        Query(sql)
    End Sub

    Public Sub RemoveSyslogConfigTempalte()
        Dim sql As String = ur.ux.di_4()
        Query(sql)
    End Sub

    Public Sub RemoveSyslogConfigByIdGroup(idGroup As String)
        Dim sql As String = ur.ux.dJ_3() & Escape(idGroup) & ur.ux.dc()
        Query(sql)
    End Sub

    ''' <summary>
    ''' Builds one insert per service in a single batch. DatePC is appended as a bare number, and an
    ''' empty list writes nothing.
    ''' </summary>
    Public Sub AddServices(id_computer As Integer, ServicesList As IEnumerable(Of Service), DatePC As Integer)
        Dim sql As String = ur.ux.A()
        For Each serviceItem As Service In ServicesList
            sql = sql & ur.ux.dj_4() & Escape(serviceItem.Name) & ur.ux.dK() & Escape(CStr(id_computer)) & ur.ux.dK() & Escape(serviceItem.Description) & ur.ux.dK() & Escape(serviceItem.Started) & ur.ux.dK() & Escape(serviceItem.StartMode) & ur.ux.dK() & Escape(serviceItem.Caption) & ur.ux.dF_3() & CStr(DatePC) & ur.ux.df_4()
        Next
        If sql.ToString().Length > 1 Then
            FastWrite(sql)
        End If
    End Sub
End Class
