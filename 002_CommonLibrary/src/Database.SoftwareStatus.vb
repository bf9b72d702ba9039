Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Management
Imports System.Text.RegularExpressions
Imports CommonLibrary.ITAssetTool.DataType
Partial Public Class Database
#Region "Field"

#End Region
    ''' <summary>
    ''' Collects every computer/software pair from v_software_versions with CHECKEXIST = 1 into a
    ''' dictionary keyed "computerId_softwareId" with value 1, so callers test presence by key. For
    ''' example, computer 7 with software 42 gives the key "7_42". The result is typed Object but
    ''' holds a Dictionary(Of String, Integer).
    ''' </summary>
    Public Function CheckIfSoftwareIsInstalled() As Object
        Dim dict_res As New System.Collections.Generic.Dictionary(Of String, Integer)
        Dim sql As New System.Text.StringBuilder
        Dim _computerId As Integer = 0
        Dim _softwareId As Integer = 0
        ' The SQLite branch builds its own connection from the default connection string, while
        ' the SQL Server branch builds one from MSSQL_parameters.
        If Is_MSSQL = False Then

            sql.Append("select ID_computer, id_software, CHECKEXIST from v_software_versions where CHECKEXIST =1 ")
            Dim connectionstring As String = GetConnectionString(Nothing, Nothing, False)

            Dim _Connection As New SQLiteConnection(connectionstring)
            Dim _DataSet As New DataSet
            Dim _dataadapter As New SQLiteDataAdapter(sql.ToString, _Connection)
            ' Fill opens a closed connection itself and returns it to the closed state afterwards,
            ' so no explicit Open is needed before it.
            _dataadapter.Fill(_DataSet)
            Dim rows() As DataRow = _DataSet.Tables(0).Select()
            For Each row As DataRow In rows
                If (row.Item("CHECKEXIST") = 1) Then
                    _computerId = row.Item("ID_computer")
                    _softwareId = row.Item("id_software")
                    ' As in the SQL Server branch, a repeated pair is skipped, so each key holds
                    ' the value 1 exactly once.
                    If Not dict_res.ContainsKey(CStr(_computerId) & "_" & CStr(_softwareId)) Then dict_res.Add(CStr(_computerId) & "_" & CStr(_softwareId), 1)
                End If
            Next
            _Connection.Close()
        Else
            Dim ConnectionString As String = GetConnectionString(Nothing, MSSQL_parameters, True)
            ' The Using block disposes Conn1 on every exit path, including when Fill or a row
            ' conversion throws.
            Using Conn1 As New SqlConnection(ConnectionString)
                sql.AppendLine("select ID_computer, id_software, CHECKEXIST from v_software_versions where CHECKEXIST = 1")

                Dim _DataSet As New DataSet
                Dim _dataadapter As New SqlDataAdapter(sql.ToString, Conn1)
                ' Any failure in Fill or in the loop is caught without a message, and the method
                ' returns whatever keys were added before the failure (none if Fill itself
                ' failed).
                Try
                    _dataadapter.Fill(_DataSet)

                    ' With no result set there is no table to read, and the method returns an
                    ' empty dictionary.
                    If _DataSet.Tables.Count > 0 Then
                        For Each row As DataRow In _DataSet.Tables(0).Rows
                            ' DBNull is tested before conversion because Convert.ToInt32 cannot
                            ' convert it. Convert accepts whatever numeric type the provider
                            ' returns.
                            If Not IsDBNull(row("CHECKEXIST")) AndAlso Convert.ToInt32(row("CHECKEXIST")) = 1 Then
                                Dim computerId As Integer = Convert.ToInt32(row("ID_computer"))
                                Dim softwareId As Integer = Convert.ToInt32(row("id_software"))
                                Dim key As String = computerId.ToString() & "_" & softwareId.ToString()
                                ' A repeated pair is skipped, so each key holds the value 1
                                ' exactly once.
                                If Not dict_res.ContainsKey(key) Then
                                    dict_res.Add(key, 1)
                                End If
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try


            End Using


        End If
        Return dict_res
    End Function

    ''' <summary>
    ''' For one software id (0 by default: every software), pairs every computer with that software and attaches its
    ''' process, version, license and exclusion data. It then adds suffixed flag keys per computer
    ''' to a string dictionary. cn must be a SQLiteConnection or SqlConnection that matches
    ''' Is_MSSQL, because the CType conversion below fails on any other type.
    ''' </summary>
    Public Function CheckStatusSoftware(cn As Object, Optional id_softwareDaVerificare As Integer = 0, Optional detailed As Boolean = True) As Object
        ' versione un po' diversa di quella riportata nella gestione stati software
        Dim dict_res As New System.Collections.Generic.Dictionary(Of String, String)
        Dim sqlben As New System.Text.StringBuilder
        ' The detailed flag is consulted only when Is_MSSQL is true. The SQLite text and the
        ' detailed SQL Server text are identical, and the non-detailed text only adds the
        ' software.ALLOW_RUN column.
        If Is_MSSQL = False Then
            ' versione SQLite
            sqlben.Append("select computer.id, software.ID,  CASE WHEN license.id IS NULL THEN 0 ELSE version.status_license")
            sqlben.Append(" END AS version_status_license, ")
            sqlben.Append(" process.allowed_scan , software.always_installed, version.allowed,")
            sqlben.Append(" r_exclude_computer_software.id_software As es_id_software,")
            sqlben.Append(" r_exclude_computer_software.id_computer As es_id_computer,")
            sqlben.Append(" r_exclude_computer_software.include  As es_include")
            ' The comma between computer and software is a cross join, so every computer appears
            ' with the software. The left joins keep the pair even when no process, version or
            ' exclusion row exists, leaving those columns NULL.
            sqlben.Append(" from computer,software  left join process on process.id=software.ALLOW_PROCESS  left join version on version.id_software=software.id  left join ")
            ' The id is an Integer, so the appended text is a plain number. With the default 0,
            ' every software is kept.
            sqlben.Append(" license on version.status_license=license.id left join r_exclude_computer_software on (computer.id = r_exclude_computer_software.id_computer and software.ID = r_exclude_computer_software.id_software) where (software.id=" & id_softwareDaVerificare & " or " & id_softwareDaVerificare & "=0) ")
            ' GROUP BY collapses a software's several versions to one row per computer/software
            ' pair; in SQLite the ungrouped columns then come from an arbitrary row of the group.
            sqlben.Append(" Group by computer.id,software.ID ORDER BY computer.id; ")

        ElseIf detailed = True Then
            ' PREPARAZIONE QUERY
            sqlben.Append("select computer.id, software.ID,  CASE WHEN license.id IS NULL THEN 0 ELSE version.status_license")
            sqlben.Append(" END AS version_status_license, ")
            sqlben.Append(" process.allowed_scan , software.always_installed, version.allowed, ")
            sqlben.Append(" r_exclude_computer_software.id_software As es_id_software,")
            sqlben.Append(" r_exclude_computer_software.id_computer As es_id_computer,")
            sqlben.Append(" r_exclude_computer_software.include  As es_include")
            sqlben.Append(" from computer,software  left join process on process.id=software.ALLOW_PROCESS  left join version on version.id_software=software.id  left join ")
            sqlben.Append(" license on version.status_license=license.id left join r_exclude_computer_software on (computer.id = r_exclude_computer_software.id_computer and software.ID = r_exclude_computer_software.id_software) where (software.id=" & id_softwareDaVerificare & " or " & id_softwareDaVerificare & "=0) ")
            sqlben.Append(" Group by computer.id,software.ID ORDER BY computer.id; ")

        Else ' NO DETTAGLI
            sqlben.Append("select computer.id, software.ID,  CASE WHEN license.id IS NULL THEN 0 ELSE version.status_license")
            sqlben.Append(" END AS version_status_license, ")
            sqlben.Append(" process.allowed_scan , software.always_installed, version.allowed,")
            sqlben.Append(" r_exclude_computer_software.id_software As es_id_software,")
            sqlben.Append(" r_exclude_computer_software.id_computer As es_id_computer,")
            sqlben.Append(" r_exclude_computer_software.include  As es_include, software.ALLOW_RUN  ")
            sqlben.Append(" from computer,software  left join process on process.id=software.ALLOW_PROCESS  left join version on version.id_software=software.id  left join ")
            sqlben.Append(" license on version.status_license=license.id left join r_exclude_computer_software on (computer.id = r_exclude_computer_software.id_computer and software.ID = r_exclude_computer_software.id_software) where (software.id=" & id_softwareDaVerificare & " or " & id_softwareDaVerificare & "=0) ")
            sqlben.Append(" Group by computer.id,software.ID ORDER BY computer.id; ")
        End If

        ' These locals hold the current row's values and are overwritten on each iteration.
        Dim _id_computer As Integer = 0
        Dim _id_software As Integer = 0
        Dim _version_status_license As String = Nothing
        Dim _allowed As String = Nothing
        Dim _alwaysInstalled As Integer = 0
        Dim _allowedScan As Integer = 0

        Dim _DataSet4 As New DataSet

        ' cn is not opened here; Fill opens a closed connection and closes it again.
        If Is_MSSQL = False Then
            Dim _Connection As SQLiteConnection = CType(cn, SQLiteConnection)
            Dim _dataadapter As New SQLiteDataAdapter(sqlben.ToString, _Connection)
            ' On SQLite a failed Fill is swallowed silently, whereas the SQL Server branch writes
            ' the exception to the console.
            Try
                _dataadapter.Fill(_DataSet4)
            Catch ex As Exception
            End Try

        Else

            Dim _Connection As SqlConnection = CType(cn, SqlConnection)
            Dim _dataadapter As New SqlDataAdapter(sqlben.ToString, _Connection)
            Try
                _dataadapter.Fill(_DataSet4)
            Catch ex As Exception
                Console.WriteLine(ex)
            End Try
        End If

        ' Select with no filter returns every row of the first table in its stored order, which
        ' follows the ORDER BY on computer id.
        Dim rows As DataRow() = _DataSet4.Tables(0).Select()

        For Each row As DataRow In rows
            _id_computer = CInt(row.Item(0))
            _id_software = CInt(row.Item(1))
            _version_status_license = CStr(row.Item("version_status_license"))
            ' A missing version or process row (NULL from the left join) counts as 0.
            _allowed = CStr(If(IsDBNull(row.Item("allowed")), 0, row.Item("allowed")))
            _alwaysInstalled = CInt(row.Item("always_installed"))
            _allowedScan = CInt(If(IsDBNull(row.Item("allowed_scan")), 0, row.Item("allowed_scan")))

            ' SEGNALAZIONE VERSIONE IMMEDIATA
            If _allowed = 1 Then
                ' With one row per pair, each suffixed key is added once; the Integer 1 is stored
                ' as "1" because the dictionary holds strings. For example, computer 7 and
                ' software 42 with allowed 1 give "42,7_SVS", the key GetChanges looks up.
                dict_res.Add(_id_software & ur.ux.I & _id_computer & "_SVS", 1)
            End If
            ' _SVD needs allowed = 1 and always_installed = 0. For example, allowed 1 with
            ' always_installed 0 adds both "42,7_SVS" and "42,7_SVD".
            If _allowed = 1 AndAlso _alwaysInstalled = 0 Then
                dict_res.Add(_id_software & ur.ux.I & _id_computer & "_SVD", 1)
            End If
            ' _SVNP needs the CASE result to be exactly 1 (license id 1 present), allowed = 0 and
            ' allowed_scan = 0; a license status of 3 never sets it here.
            If _version_status_license = 1 AndAlso _allowed = 0 AndAlso _allowedScan = 0 Then
                dict_res.Add(_id_software & ur.ux.I & _id_computer & "_SVNP", 1)
            End If
        Next
        Return dict_res
    End Function

    ''' <summary>
    ''' Applies the same three flags as CheckStatusSoftware, but selects software by display name
    ''' instead of id. ContainsKey guards every insert, and each value is
    ''' GT.tr_SoftwareVersionLikeLicense rather than 1.
    ''' </summary>
    Public Function CheckStatusSoftwareT(cn As Object, Optional softwareNameDaVerificare As String = vbNullString, Optional detailed As Boolean = True) As Dictionary(Of String, String)
        Dim dict_res As New Dictionary(Of String, String)
        Dim sqlben As New System.Text.StringBuilder
        If Is_MSSQL = False Then
            ' versione SQLite
            sqlben.Append("select computer.id as id_computer, software.ID as id_software,s.display_name as software_name, CASE WHEN license.id IS NULL THEN 0 ELSE version.status_license")
            sqlben.Append("  END AS version_status_license, ")
            sqlben.Append(" process.allowed_scan , software.always_installed, version.allowed")
            sqlben.Append("  from computer,software  left join process on process.id=software.ALLOW_PROCESS  left join  version on version.id_software=software.id  left join   license on version.status_license=license.id left join software s on s.id=software.ID")
            ' An empty or Nothing name adds no WHERE clause, so every software on every computer
            ' is returned.
            If Not String.IsNullOrEmpty(softwareNameDaVerificare) Then
                ' This branch and the detailed one match the name anywhere in display_name
                ' ('%name%'). The non-detailed branch matches only a prefix ('name%'), so "Office"
                ' finds "Microsoft Office" here but not there.
                sqlben.Append(" WHERE s.display_name Like '%" & Escape(softwareNameDaVerificare) & "%' ")
            End If
            sqlben.Append(" Group by computer.id,software.ID ORDER BY computer.id;")
        ElseIf detailed = True Then
            ' PREPARAZIONE QUERY
            sqlben.Append("select computer.id as id_computer, software.ID as id_software,s.display_name as software_name, CASE WHEN license.id IS NULL THEN 0 ELSE version.status_license")
            sqlben.Append("  END AS version_status_license, ")
            sqlben.Append(" process.allowed_scan , software.always_installed, version.allowed")
            sqlben.Append("  from computer,software  left join process on process.id=software.ALLOW_PROCESS  left join  version on version.id_software=software.id  left join   license on version.status_license=license.id left join software s on s.id=software.ID")
            If Not String.IsNullOrEmpty(softwareNameDaVerificare) Then
                sqlben.Append(" WHERE s.display_name Like '%" & Escape(softwareNameDaVerificare) & "%' ")
            End If
            sqlben.Append(" Group by computer.id,software.ID ORDER BY computer.id;")
        Else
            ' CROSS JOIN produces the same pairing as the comma join used in the other two query
            ' texts.
            sqlben.Append("SELECT computer.id AS id_computer,")
            sqlben.Append("       software.ID AS id_software,")
            sqlben.Append("       s.display_name AS software_name,")
            sqlben.Append("       CASE WHEN license.id IS NULL THEN 0 ELSE version.status_license END AS version_status_license,")
            sqlben.Append("       process.allowed_scan,")
            sqlben.Append("       software.always_installed,")
            sqlben.Append("       version.allowed,")
            sqlben.Append("       software.ALLOW_RUN")
            sqlben.Append(" FROM computer")
            sqlben.Append("     CROSS JOIN software")
            sqlben.Append("     LEFT JOIN process ON process.id = software.ALLOW_PROCESS")
            sqlben.Append("     LEFT JOIN version ON version.id_software = software.id")
            sqlben.Append("     LEFT JOIN license ON version.status_license = license.id")
            sqlben.Append("     LEFT JOIN software s ON s.id = software.ID")
            If Not String.IsNullOrEmpty(softwareNameDaVerificare) Then
                sqlben.Append(" WHERE s.display_name LIKE '" & Escape(softwareNameDaVerificare) & "%'")
            End If
            sqlben.Append(" GROUP BY computer.id, software.ID")
            sqlben.Append(" ORDER BY computer.id;")
        End If

        Dim DataSet As New DataSet

        Try
            ' The adapter is typed Object so one late-bound Fill call serves both provider
            ' adapters; this relies on Option Strict being off.
            Dim adapter As Object
            If (Is_MSSQL = False) Then
                adapter = New SQLiteDataAdapter(sqlben.ToString, CType(cn, SQLiteConnection))
            Else
                adapter = New SqlDataAdapter(sqlben.ToString, CType(cn, SqlConnection))
            End If


            adapter.Fill(DataSet)
        Catch ex As Exception
            ' A failed Fill is only printed to the console; no exception reaches the caller from
            ' here.
            Console.WriteLine(ex)
        End Try

        Dim row As DataRow
        For Each row In DataSet.Tables(0).Rows
            ' The computer id is kept as text because it is only used to build dictionary keys.
            Dim idComputer = row.Item("id_computer").ToString()
            Dim _id_software = CInt(row.Item("id_software"))
            ' Convert.ToBoolean turns any nonzero number into True. A license status of 3
            ' therefore counts here, unlike CheckStatusSoftware, which tests for exactly 1.
            Dim _version_status_license = Convert.ToBoolean(row.Item("version_status_license"))
            ' A missing version or process row (NULL) counts as False.
            Dim _allowed = Convert.ToBoolean(If(IsDBNull(row.Item("allowed")), 0, row.Item("allowed")))
            Dim _alwaysInstalled = Convert.ToBoolean(row.Item("always_installed"))
            Dim _allowedScan = Convert.ToBoolean(If(IsDBNull(row.Item("allowed_scan")), 0, row.Item("allowed_scan")))

            ' SEGNALAZIONE VERSIONE IMMEDIATA
            If (_allowed AndAlso (Not (dict_res.ContainsKey(softwareNameDaVerificare & ur.ux.I & idComputer & "_SVS")))) Then
                dict_res.Add(softwareNameDaVerificare & ur.ux.I & idComputer & "_SVS", GT.tr_SoftwareVersionLikeLicense)
            End If
            If (_allowed AndAlso (_alwaysInstalled = False) AndAlso (Not (dict_res.ContainsKey(softwareNameDaVerificare & ur.ux.I & idComputer & "_SVD")))) Then
                dict_res.Add(softwareNameDaVerificare & ur.ux.I & idComputer & "_SVD", GT.tr_SoftwareVersionLikeLicense)
            End If
            ' _SVNP requires a nonzero license status with version.allowed false and
            ' process.allowed_scan false.
            If (_version_status_license AndAlso (_allowed = False)) Then
                If (_allowedScan = False AndAlso (Not (dict_res.ContainsKey(softwareNameDaVerificare & ur.ux.I & idComputer & "_SVNP")))) Then
                    dict_res.Add(softwareNameDaVerificare & ur.ux.I & idComputer & "_SVNP", GT.tr_SoftwareVersionLikeLicense)
                End If
            End If
        Next
        Return dict_res
    End Function

    ''' <summary>
    ''' Imposta l'approvazione del software monitor
    ''' </summary>
    Public Function CangeSoftwareMonitor(id, dato) As Object
        ' Opens the connection from GetConnessione, turns dato into 1 or 0, and runs an UPDATE on
        ' monitor_software through Query. It then closes the connection and returns True when
        ' Query returned something, False when it returned Nothing.
        Dim m As Object
        Dim conn = GetConnessione()

        ' Close before Open moves a non-open connection into the closed state, from which Open can
        ' be called.
        If conn.State <> ConnectionState.Open Then
            conn.Close()
            conn.Open()
        End If
        ' attesa per connessioni in stallo
        If conn.State = ConnectionState.Connecting Then
            Threading.Thread.Sleep(10000)
        End If
        ' dato is untyped. True becomes 1, and the second test then compares 1 with False, which
        ' fails, so the value stays 1; False becomes 0.
        If dato = True Then
            dato = 1
        End If
        If dato = False Then
            dato = 0
        End If

        ' A Nothing id becomes an empty string. Both values are escaped and quoted as string
        ' literals in the statement text.
        Dim result As Object = Me.Query("UPDATE monitor_software SET approvato = '" & Escape(dato) & "' WHERE id = '" & Escape(CStr(If(id, ""))) & "'")
        conn.Close()
        If result Is Nothing Then
            m = False
        Else
            m = True
        End If
        Return m
    End Function

    ''' <summary>
    ''' Imposta l'approvazione del processo monitor
    ''' </summary>
    Public Function CangeProcessApproved(nomeprocesso, dato) As Object
        ' Does the same as CangeSoftwareMonitor, but for monitor_process: it matches the process
        ' by name with LIKE and logs the change at debug level.
        Dim m As Object
        Dim conn = GetConnessione()

        If conn.State <> ConnectionState.Open Then
            conn.Close()
            conn.Open()
        End If
        ' attesa per connessioni in stallo
        If conn.State = ConnectionState.Connecting Then
            Threading.Thread.Sleep(10000)
        End If
        If dato = True Then
            dato = 1
        End If
        If dato = False Then
            dato = 0
        End If

        ' The name goes through AsLikeLiteral, so a caller may pass either raw text or an
        ' already-quoted SQL literal.
        Dim result As Object = Me.Query("UPDATE monitor_process SET approved = '" & Escape(dato) & "' WHERE name" & " LIKE " & AsLikeLiteral(CStr(If(nomeprocesso, ""))) & ";")
        conn.Close()
        ' The log entry is written whatever Query returned.
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Cambio Approvazione Processo " & nomeprocesso, 0)
        If result Is Nothing Then
            m = False
        Else
            m = True
        End If
        Return m
    End Function
    ''' <summary>
    ''' Returns the value unchanged when it is already a single-quoted literal whose inner quotes
    ''' appear only as doubled pairs; otherwise it escapes the value and wraps it in quotes.
    ''' "'O''Neil'" has the inner text O''Neil, which holds no lone quote once each '' pair is
    ''' removed, so it passes through. "'a'b'" and "abc" are escaped and wrapped. The length check
    ''' stops a lone "'" from counting as a literal.
    ''' </summary>
    Private Function AsLikeLiteral(value As String) As String
        If value.Length >= 2 AndAlso value.StartsWith("'") AndAlso value.EndsWith("'") AndAlso
           Not value.Substring(1, value.Length - 2).Replace("''", "").Contains("'") Then
            Return value
        End If
        Return "'" & Escape(value) & "'"
    End Function
    Function GetLatestVersionInstalledT(ByVal idSoftware As String, idComputer As Integer) As Object
        Dim out As Object = Nothing
        Dim sql As String = My.Resources.QueryString.GetLastVersionByComputerId
        Dim connectio = GetConnessione()
        If connectio.State <> ConnectionState.Open Then
            connectio.Close()
            connectio.Open()
        End If
        Try
            ' The shared connection from GetConnessione stays usable after the call.
            If connectio IsNot Nothing Then
                ' The command comes from the connection, so it serves SQLite and SQL Server alike.
                Using cmd As DbCommand = connectio.CreateCommand()
                    cmd.CommandText = sql
                    CObj(cmd.Parameters).AddWithValue("@name1", idSoftware)
                    CObj(cmd.Parameters).AddWithValue("@idComputer", idComputer)
                    ' ExecuteScalar returns Nothing when the query yields no rows and DBNull when
                    ' the first column is NULL.
                    out = cmd.ExecuteScalar()
                End Using
            End If
        Catch ex As System.Exception
            Console.WriteLine("GetLatestVersionInstalled" + ex.Message)
            Return Nothing
        End Try
        Return out
    End Function
    Function GetLatestVersionInstalled(ByVal idSoftware As String, idComputer As Integer) As Object
        Dim out As Object = Nothing
        Dim sql As String = My.Resources.QueryString.GetLastVersionById
        Try
            ' The conversion to SqlConnection happens inside the Try, so a connection of another
            ' type ends in the Catch and Nothing is returned.
            Using connectio As SqlConnection = GetConnessione()
                ' Only a Closed connection is opened; other states are passed to the command as
                ' they are.
                If connectio.State = ConnectionState.Closed Then
                    connectio.Open() ' Apre la connessione solo se è chiusa
                End If
                Using cmd As New SqlCommand(sql, connectio)
                    cmd.Parameters.AddWithValue("@idSoftware", idSoftware)
                    cmd.Parameters.AddWithValue("@idComputer", idComputer)
                    out = cmd.ExecuteScalar()
                End Using
            End Using
        Catch ex As System.Exception
            Console.WriteLine("GetLatestVersionInstalled" + ex.Message)
            Return Nothing
        End Try
        Return out
    End Function
    ''' <summary>
    ''' A numeric input is the one id it names, so "305" gives [305]. Any other input is
    ''' looked up by name with the GetIdbyName query on the shared connection, and every returned id
    ''' is collected.
    ''' </summary>
    Public Function ProcessX(inputString As String) As List(Of Integer)
        Dim digitList As New List(Of Integer)()

        If IsNumeric(inputString) Then
            digitList.Add(inputString)
            Return digitList
        Else
            Try
                If connessione.State <> ConnectionState.Open Then
                    connessione.Close()
                    connessione.Open()
                End If
                Using cmd As DbCommand = connessione.CreateCommand()
                    cmd.CommandText = My.Resources.QueryString.GetIdbyName
                    Dim param1 As DbParameter = cmd.CreateParameter()
                    param1.ParameterName = "@name1"
                    param1.Value = inputString
                    cmd.Parameters.Add(param1)

                    ' Ids are appended in reader order; no matching rows leaves the list empty.
                    Using reader As DbDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            digitList.Add(Convert.ToInt32(reader("id")))
                        End While
                    End Using
                End Using
            Catch ex As Exception
                Console.WriteLine("Errore ProcessX: " & ex.Message)
            Finally
                If connessione.State = ConnectionState.Open Then
                    connessione.Close()
                End If
            End Try

            Return digitList
        End If
    End Function
    Public Function ProcessXPCT(inputString As String, id_computer As Integer) As List(Of Integer)
        Dim digitList As New List(Of Integer)()

        If IsNumeric(inputString) Then
            ' The String is converted to Integer implicitly, which relies on Option Strict being
            ' off.
            digitList.Add(inputString)
            Return digitList
        Else
            Try
                If connessione.State <> ConnectionState.Open Then
                    connessione.Close()
                    connessione.Open()
                End If
                Using cmd As DbCommand = connessione.CreateCommand()
                    cmd.CommandText = My.Resources.QueryString.GetIdbyNamePCT
                    Dim param1 As DbParameter = cmd.CreateParameter()
                    param1.ParameterName = "@name1"
                    param1.Value = inputString
                    cmd.Parameters.Add(param1)

                    Dim param2 As DbParameter = cmd.CreateParameter()
                    param2.ParameterName = "@id_computer"
                    param2.Value = id_computer
                    cmd.Parameters.Add(param2)

                    Using reader As DbDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            ' Each row's id column is converted to Int32 and appended in reader
                            ' order; an error is printed, and the ids read so far are returned
                            ' after the Finally block closes the connection.
                            digitList.Add(Convert.ToInt32(reader("id")))
                        End While
                    End Using
                End Using
            Catch ex As Exception
                Console.WriteLine("Errore ProcessX: " & ex.Message)
            Finally
                If connessione.State = ConnectionState.Open Then
                    connessione.Close()
                End If
            End Try

            Return digitList
        End If
    End Function
End Class
