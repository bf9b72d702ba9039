Imports System.Data.Common
Imports System.IO
Imports System.Management
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports Microsoft.Win32

Partial Public Class Database

#Region "Public Function"


    ''' <summary>
    ''' Runs the login query and returns, as an untyped list of captions, every row whose value
    ''' decrypts with AES and pippa to text containing AppStrings.SnmpV12Tag. For example, of three
    ''' rows where one decrypted value holds the tag, the result has that one caption.
    ''' </summary>
    Public Function GetLoginAuthSNMPV12()

        Dim query As String = AppStrings.Blank()
        query = AppStrings.LoginQuery()
        Dim risultati As New List(Of String)

        ' The reader is disposed when the Using ends, even after the Catch runs. An exception from
        ' QueryReaderStart itself is raised before the Try, so it is not caught here.
        Using reader As DbDataReader = QueryReaderStart(query, Nothing)

            Try
                Do While reader.Read
                    Dim caption = reader.Item(AppStrings.CaptionField)
                    Dim valore1 = reader.Item(AppStrings.ValueField)
                    ' The match is a substring test on the whole decrypted text, so the tag may
                    ' sit anywhere in it. Rows with an empty or DBNull value are skipped before
                    ' decryption; a value that fails to decrypt throws and ends the loop at that row.
                    If valore1.ToString.Length > 0 AndAlso AES.AES_Decrypt(valore1, pippa).ToString.Contains(AppStrings.SnmpV12Tag) Then

                        risultati.Add(caption)
                    End If
                Loop
            Catch ex As Exception
                ' After an error the method still returns the captions gathered before the failing
                ' row, not an empty list.
                MsgBox(AppStrings.SnmpLoginError)
            End Try
        End Using
        Return risultati
    End Function

    ''' <summary>
    ''' Works like GetLoginAuthSNMPV12 but filters on AppStrings.SnmpV3Tag. A row whose decrypted
    ''' text contains both tags appears in both lists.
    ''' </summary>
    Public Function GetLoginAuthSNMPV3()

        Dim query As String = AppStrings.Blank()
        query = AppStrings.LoginQuery()
        Dim risultati As New List(Of String)

        Using reader As DbDataReader = QueryReaderStart(query, Nothing)

            Try
                Do While reader.Read
                    Dim caption = reader.Item(AppStrings.CaptionField)
                    Dim valore1 = reader.Item(AppStrings.ValueField)
                    ' Each row is decrypted again on every call. No plaintext is kept between this
                    ' method and the other Get methods.
                    If valore1.ToString.Length > 0 AndAlso AES.AES_Decrypt(valore1, pippa).ToString.Contains(AppStrings.SnmpV3Tag) Then

                        risultati.Add(caption)
                    End If
                Loop
            Catch ex As Exception
                MsgBox(AppStrings.SnmpLoginError)
            End Try
        End Using
        Return risultati
    End Function

    ''' <summary>
    ''' Same scan filtered on AppStrings.SnmpTag. Because the test is Contains, a row is listed
    ''' whenever that tag occurs in its decrypted text, whatever other tags it also holds.
    ''' </summary>
    Public Function GetLoginAuthSNMP()

        Dim query As String = AppStrings.Blank()
        query = AppStrings.LoginQuery()
        Dim risultati As New List(Of String)

        Using reader As DbDataReader = QueryReaderStart(query, Nothing)

            Try
                Do While reader.Read
                    Dim caption = reader.Item(AppStrings.CaptionField)
                    Dim valore1 = reader.Item(AppStrings.ValueField)
                    If valore1.ToString.Length > 0 AndAlso AES.AES_Decrypt(valore1, pippa).ToString.Contains(AppStrings.SnmpTag) Then

                        risultati.Add(caption)
                    End If
                Loop
            Catch ex As Exception
                MsgBox(AppStrings.SnmpLoginError)
            End Try
        End Using
        Return risultati
    End Function
    ''' <summary>
    ''' Unlike the SNMP methods, this applies no tag filter and returns the decrypted values
    ''' themselves rather than captions, one for each row with a non-empty value.
    ''' </summary>
    Public Function GetLoginTPY()
        Dim query As String = AppStrings.Blank()
        query = AppStrings.LoginQuery()
        Dim risultati As New List(Of String)

        Using reader As DbDataReader = QueryReaderStart(query, Nothing)

            Try
                Do While reader.Read

                    Dim valore1 = reader.Item(AppStrings.ValueField)


                    ' Rows with an empty value are skipped before decryption. A DBNull value also
                    ' turns into an empty string through ToString, so those rows are skipped too.
                    If valore1.ToString.Length > 0 Then

                        ' The plaintext goes straight into the list, so the caller receives
                        ' decrypted values.
                        risultati.Add(AES.AES_Decrypt(valore1, pippa))

                    End If


                Loop
            Catch ex As Exception
                ' As in the other Get methods, any rows decrypted before the error stay in the
                ' returned list.
                MsgBox(AppStrings.TpyLoginError)
            End Try
        End Using
        Return risultati
    End Function

#End Region

#Region "Creazione DB e Tabelle"

    ''' <summary>
    ''' Returns True or False from the setup steps, or Nothing when the first test connection fails,
    ''' because Exit Function leaves the Object result unset. Callers must handle all three.
    ''' </summary>
    Protected Function CreateDbTest(username, password, server, sqlport) As Object
        ' The connection returned here is not used or closed by this method.
        GetConnessione()
        Dim nomedb = AppStrings.Blank()
        ' The test catalog is chosen only for AppStrings.TestAdminUser. Any other user connects
        ' with the blank catalog name.
        If username = AppStrings.TestAdminUser Then
            nomedb = AppStrings.TestAdminCatalog
        End If
        ' The connection string is built by plain concatenation in this order: server, port, user,
        ' password, options, catalog.
        Dim connectionString =
                     AppStrings.ServerPart() & server & AppStrings.PortPart() & sqlport & AppStrings.UserPart & username & AppStrings.PasswordPart & password & AppStrings.OptionsPart() & AppStrings.CatalogPart() & nomedb
        'Apre la connessione
        Dim sqlConnection As New SqlClient.SqlConnection(connectionString)
        Dim sql = AppStrings.TestQuery
        Dim myCommand As New SqlClient.SqlCommand(sql, sqlConnection)
        Dim ris As String

        Try
            myCommand.Connection.Open()
            ' ExecuteScalar only has to succeed here; reaching the next line confirms that the
            ' server accepts these credentials.
            ris = myCommand.ExecuteScalar
            myCommand.Connection.Close()
        Catch ex As Exception
            MsgBox(AppStrings.ConnectionError & ex.Message.ToString, vbCritical, AppStrings.TestErrorTitle)
            Exit Function
        End Try
        ' The admin path runs three statements in order: setup on sqlConnection2, create on a
        ' separate connection built with AltPortPart and AltUserPart, then the grant on
        ' sqlConnection2 again.
        If username = AppStrings.TestAdminUser Then
            nomedb = AppStrings.AdminCatalog
            connectionString =
                     AppStrings.ServerPart() & server & AppStrings.PortPart() & sqlport & AppStrings.UserPart & username & AppStrings.PasswordPart & password & AppStrings.OptionsPart() & nomedb


            'Apre la connessione
            Dim sqlConnection2 As New SqlClient.SqlConnection(connectionString)
            sql = AppStrings.AdminSetupQuery

            Dim myCommand2 As New SqlClient.SqlCommand(sql, sqlConnection2)
            Try
                myCommand2.Connection.Open()

                ' If this or any later statement throws, the method returns False. Statements that
                ' already ran are not undone.
                myCommand2.ExecuteNonQuery()

                myCommand2.Connection.Close()


                Dim sqlConnection2create As New SqlClient.SqlConnection(AppStrings.ServerPart() & server & AppStrings.AltPortPart & sqlport & AppStrings.AltUserPart & username & AppStrings.PasswordPart & password & AppStrings.OptionsPart() & nomedb)
                sql = AppStrings.AdminCreateQuery()
                Dim myCommand2create As New SqlClient.SqlCommand(sql, sqlConnection2create)


                myCommand2create.Connection.Open()
                myCommand2create.ExecuteNonQuery()

                myCommand2create.Connection.Close()

                sql = AppStrings.AdminGrantQuery()

                ' sqlConnection2 was closed after the setup statement, so it is reopened below for
                ' the grant.
                Dim myCommand2GRANT As New SqlClient.SqlCommand(sql, sqlConnection2)

                myCommand2GRANT.Connection.Open()
                myCommand2GRANT.ExecuteNonQuery()

                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            ' The non-admin path runs the same setup, create and grant sequence against
            ' AppStrings.ToolCatalog, using PortPart for the create connection where the admin
            ' path uses AltPortPart.
            Try
                connectionString =
                    AppStrings.ServerPart() & server & AppStrings.PortPart() & sqlport & AppStrings.UserPart & username & AppStrings.PasswordPart & password & AppStrings.OptionsPart() & AppStrings.ToolCatalog

                Dim sqlConnection2 As New SqlClient.SqlConnection(connectionString)
                sql = AppStrings.ToolSetupQuery
                Dim myCommand2 As New SqlClient.SqlCommand(sql, sqlConnection2)

                ' A newly constructed SqlConnection starts Closed, so the Else branch is what
                ' opens it here.
                If myCommand2.Connection.State = Data.ConnectionState.Open Then

                Else
                    myCommand2.Connection.Open()
                End If
                myCommand2.ExecuteNonQuery()

                myCommand2.Connection.Close()
                ' The create statement runs on its own connection built with AltUserPart instead
                ' of UserPart.
                Dim sqlConnection2create As New SqlClient.SqlConnection(AppStrings.ServerPart() & server & AppStrings.PortPart() & sqlport & AppStrings.AltUserPart & username & AppStrings.PasswordPart & password & AppStrings.OptionsPart() & AppStrings.ToolCatalog)
                sql = AppStrings.ToolCreateQuery
                Dim myCommand2create As New SqlClient.SqlCommand(sql, sqlConnection2create)

                myCommand2create.Connection.Open()
                myCommand2create.ExecuteNonQuery()

                myCommand2create.Connection.Close()


                sql = AppStrings.ToolGrantQuery()

                Dim myCommand2GRANT As New SqlClient.SqlCommand(sql, sqlConnection2)

                ' sqlConnection2 was closed above, so the Else branch opens it for the grant.
                If myCommand2GRANT.Connection.State = Data.ConnectionState.Open Then
                    myCommand2GRANT.Connection.Close()
                    myCommand2GRANT.Connection.Open()
                Else
                    myCommand2GRANT.Connection.Open()
                End If
                myCommand2GRANT.ExecuteNonQuery()
                myCommand2GRANT.Connection.Close()

            Catch ex As Exception
                Return False
            End Try
            ' True is reached only when setup, create and grant have all completed without an
            ' exception.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Ensures the application database exists. In SQL Server mode it checks and creates the
    ''' database; when the check found none, it builds tables, variables and configuration, then
    ''' restarts the application. In file mode it creates tables and a default configuration when no
    ''' file exists at Path_.
    ''' </summary>
    Protected Sub CreateDbIfNotExists(Optional MSSQL_parameters As CommonLibrary.ITAssetTool.DataType.IATConfig = Nothing)
        Dim con As DbConnection = GetConnessione()
        ' CreateDirectory has no effect when the folder already exists, so this runs safely on
        ' every start.
        Directory.CreateDirectory(Application.StartupPath & AppStrings.DataFolder())
        Dim ris
        Dim nomedb = AppStrings.Blank()
        ' A catalog name is set only when the supplied SQL user equals AppStrings.DefaultSqlUser.
        If MSSQL_parameters IsNot Nothing AndAlso MSSQL_parameters.SQLUser = AppStrings.DefaultSqlUser Then nomedb = AppStrings.DefaultUserCatalog
        If Is_MSSQL Then
            Try
                Dim srvName() As String
                ' Only the host part before the backslash is used for this connection, so "A\B"
                ' gives "A". If MSSQL_parameters is Nothing, this throws and the outer Catch shows
                ' AppStrings.DbError.
                srvName = MSSQL_parameters.MSSqlIstance.Split("\"c)

                Using connection As New SqlClient.SqlConnection(
                     AppStrings.InstanceServerPart & srvName(0) & AppStrings.PortPart() & MSSQL_parameters.SQLPort & AppStrings.InstanceUserPart & MSSQL_parameters.SQLUser & AppStrings.PasswordPart & MSSQL_parameters.SQLPassword & AppStrings.InstanceCatalogPart() & nomedb)
                    Dim sql = AppStrings.DbExistsQuery

                    Dim myCommand As New SqlClient.SqlCommand(sql, connection)
                    Try
                        myCommand.Connection.Open()
                        ' ExecuteScalar gives Nothing when the query returns no rows. That Nothing
                        ' later selects the first-time setup path.
                        ris = myCommand.ExecuteScalar
                        myCommand.Connection.Close()
                    Catch ex As Exception
                        MsgBox(AppStrings.ConnectionError & ex.Message.ToString, vbCritical, AppStrings.DbCheckTitle)
                        ' A failed connection ends the whole process after the message box.
                        Environment.Exit(0)
                    End Try
                    ' The create statement runs whether or not the check found a database. If it
                    ' fails, the method returns before any table setup.
                    sql = AppStrings.DbCreateQuery
                    Using command As New SqlClient.SqlCommand(sql, connection)
                        Try
                            connection.Open()
                            command.ExecuteNonQuery()
                            connection.Close()
                        Catch ex As Exception
                            MsgBox(AppStrings.DbCreateError & ex.Message, vbCritical, AppStrings.ErrorTitle)
                            Return
                        End Try
                    End Using
                End Using
                ' Any non-Nothing result, including DBNull, counts as an existing database, so
                ' setup is skipped.
                If ris IsNot Nothing Then
                    Return
                Else
                    Using cinit = New SqlClient.SqlConnection(
                             AppStrings.ServerPart() & MSSQL_parameters.MSSqlIstance & AppStrings.PortPart() & MSSQL_parameters.SQLPort & AppStrings.SetupUserPart & MSSQL_parameters.SQLUser & AppStrings.PasswordPart & MSSQL_parameters.SQLPassword & AppStrings.SetupOptionsPart)
                        Try
                            ' Tables are created first, followed by variables, the two setup
                            ' queries and the configuration. An exception at any step stops the
                            ' rest and shows AppStrings.SetupError.
                            Create_Table()

                            AddTabVar(AppStrings.VersionVarName, AppStrings.VersionVarValue, AppStrings.DefaultFlag)
                            AddTabVar(AppStrings.SqlUserVarName, AppStrings.DefaultSqlUser, AppStrings.DefaultFlag)
                            Query(AppStrings.FirstSetupQuery)
                            Query(AppStrings.SecondSetupQuery)

                            ' The SQL password is encrypted with pippa before it reaches
                            ' SetConfig. The AD password stays blank when empty, and a Nothing
                            ' Password_AD would throw on Length.
                            Sql_password = AES.AES_Encrypt(MSSQL_parameters.SQLPassword, pippa)
                            Dim AD_password = AppStrings.Blank
                            If MSSQL_parameters.Password_AD.Length > 0 Then
                                AD_password = AES.AES_Encrypt(MSSQL_parameters.Password_AD, pippa)
                            End If
                            ' SetConfig takes 23 positional arguments, so their order must match
                            ' its signature. The access key and one flag come from AppStrings
                            ' defaults rather than from the parameters.
                            SetConfig(MSSQL_parameters.ServerPort, MSSQL_parameters.MaxDayToKeep, AppStrings.DefaultAccessKey, MSSQL_parameters.SmtpServer, MSSQL_parameters.SmtpPort, MSSQL_parameters.SmtpUser, MSSQL_parameters.SmtpPassword, MSSQL_parameters.ErrorLevel, MSSQL_parameters.RegistryLog, MSSQL_parameters.MailFrom, MSSQL_parameters.SSLTSL, MSSQL_parameters.Guid, MSSQL_parameters.MSSqlIstance, MSSQL_parameters.SQLUser, Sql_password, MSSQL_parameters.KEY, AppStrings.DefaultFlag, MSSQL_parameters.Domain_AD, MSSQL_parameters.Admin_AD, AD_password, MSSQL_parameters.Pooling_minutes, MSSQL_parameters.Antivirus, MSSQL_parameters.SQLPort)
                            MsgBox(AppStrings.RestartMessage, vbOKOnly, AppStrings.RestartTitle)
                            ' The pause starts after the user dismisses the message.
                            ' Application.Restart then closes this instance and starts a new one.
                            System.Threading.Thread.Sleep(3000)
                            Application.Restart()
                        Catch ex As Exception
                            MsgBox(AppStrings.SetupError & ex.Message, vbCritical, AppStrings.ErrorTitle)
                            Return
                        End Try


                    End Using
                End If
                ' con from GetConnessione is closed on both the success and error paths. In this
                ' branch it was never opened here.
                con.Close()
            Catch ex As Exception
                con.Close()
                MsgBox(AppStrings.DbError & ex.Message, vbCritical, AppStrings.ErrorTitle)
            End Try

        Else
            ' In file mode, the existence of the file at Path_ alone decides whether setup runs.
            ' An existing file is left untouched.
            Dim ElencoFile As System.IO.FileInfo = New System.IO.FileInfo(Path_)
            If Not ElencoFile.Exists Then
                ' con is opened before Create_Table and closed after SetConfig.
                con.Open()
                Create_Table()

                Logger.Log(Logger.ErrorLevel.LOG_INFO, String.Format(AppStrings.LogFormat, Environment.NewLine, DateTime.Now, AppStrings.DbCreatedLog), 0)

                ' The default configuration uses SMTP port 25 and blanks for credentials, server
                ' names and keys, with positions matching the SQL Server call above.
                SetConfig(AppStrings.DefaultServerPort, AppStrings.DefaultDaysToKeep, AppStrings.DefaultFlag, AppStrings.Blank, 25, AppStrings.Blank, AppStrings.Blank, AppStrings.DefaultErrorLevel, AppStrings.DefaultFlag, AppStrings.Blank, AppStrings.DefaultFlag, AppStrings.Blank, AppStrings.Blank, AppStrings.Blank, AppStrings.Blank, AppStrings.Blank, AppStrings.DefaultFlag, AppStrings.Blank, AppStrings.Blank, AppStrings.Blank, AppStrings.DefaultPooling, AppStrings.Blank, AppStrings.DefaultSqlPort)
                con.Close()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Variant setup that checks for the database over a TrustedOptionsPart connection and treats a
    ''' positive numeric result as existing. It reports failures to Logger and the console instead
    ''' of message boxes, and its file branch also adds the version variable.
    ''' </summary>
    Protected Sub CreateDbIfNotExistsold(Optional MSSQL_parameters As CommonLibrary.ITAssetTool.DataType.IATConfig = Nothing)
        Dim con As DbConnection = GetConnessione()
        Directory.CreateDirectory(Application.StartupPath & AppStrings.DataFolder())
        Dim nomedb = AppStrings.Blank()
        If MSSQL_parameters IsNot Nothing AndAlso MSSQL_parameters.SQLUser = AppStrings.DefaultSqlUser Then nomedb = AppStrings.DefaultUserCatalog
        If Is_MSSQL Then
            Try
                'Apre la connessione
                Dim sqlConnection As New SqlClient.SqlConnection(AppStrings.ServerPart() & MSSQL_parameters.MSSqlIstance & AppStrings.PortPart() & MSSQL_parameters.SQLPort & AppStrings.TrustedOptionsPart)
                Dim sql = AppStrings.DbExistsQuery
                Dim myCommand As New SqlClient.SqlCommand(sql, sqlConnection)
                Dim ris As String = AppStrings.Blank

                Try
                    myCommand.Connection.Open()
                    ' An Object result is assigned to a String here. A Nothing result leaves ris
                    ' as Nothing, which CDbl below converts to 0.
                    ris = myCommand.ExecuteScalar
                    myCommand.Connection.Close()
                Catch ex As Exception
                    Logger.Log(Logger.ErrorLevel.LOG_ERR, String.Format(AppStrings.LogFormat, Environment.NewLine, DateTime.Now, AppStrings.ConnectionError & ex.Message.ToString), 0)
                    Console.WriteLine(AppStrings.ConsoleConnectionError & ex.Message.ToString)
                    Environment.Exit(0)
                End Try

                ' CDbl turns the scalar into a number: "1" opens con, while 0 or Nothing leads to
                ' creation. A non-numeric result throws into the outer Catch, after which con is
                ' closed.
                If CDbl(ris) > 0 Then
                    con.Open()
                Else
                    ' Creation uses a third connection built from AltServerPart, UserPart and
                    ' CreateCatalogPart with the full instance name, not a split host.
                    Dim sqlConnectionCreate As New SqlClient.SqlConnection(AppStrings.AltServerPart & MSSQL_parameters.MSSqlIstance & AppStrings.PortPart() & MSSQL_parameters.SQLPort & AppStrings.UserPart & MSSQL_parameters.SQLUser & AppStrings.PasswordPart & MSSQL_parameters.SQLPassword & AppStrings.CreateCatalogPart & nomedb)
                    Dim sqlCreate = AppStrings.CreateDbQuery
                    Dim myCommandCreate As New SqlClient.SqlCommand(sqlCreate, sqlConnectionCreate)

                    Try
                        myCommandCreate.Connection.Open()
                        myCommandCreate.ExecuteNonQuery()
                        myCommandCreate.Connection.Close()
                    Catch ex As Exception
                        Logger.Log(Logger.ErrorLevel.LOG_ERR, String.Format(AppStrings.LogFormat, Environment.NewLine, DateTime.Now, AppStrings.CreateDbError & ex.Message.ToString), 0)
                        Console.WriteLine(AppStrings.CreateDbError & ex.Message.ToString)
                        Return
                    End Try

                    Try
                        Create_Table()
                        ' Both passwords are encrypted before AddTabVar and the setup queries run,
                        ' so an encryption failure stops setup before any variable is written.
                        Sql_password = AES.AES_Encrypt(MSSQL_parameters.SQLPassword, pippa)
                        Dim AD_password = AppStrings.Blank
                        If MSSQL_parameters.Password_AD.Length > 0 Then
                            AD_password = AES.AES_Encrypt(MSSQL_parameters.Password_AD, pippa)
                        End If
                        AddTabVar(AppStrings.VersionVarName, AppStrings.VersionVarValue, AppStrings.DefaultFlag)
                        AddTabVar(AppStrings.SqlUserVarName, AppStrings.DefaultSqlUser, AppStrings.DefaultFlag)
                        Query(AppStrings.FirstSetupQuery)
                        Query(AppStrings.SecondSetupQuery)
                        SetConfig(MSSQL_parameters.ServerPort, MSSQL_parameters.MaxDayToKeep, AppStrings.DefaultAccessKey, MSSQL_parameters.SmtpServer, MSSQL_parameters.SmtpPort, MSSQL_parameters.SmtpUser, MSSQL_parameters.SmtpPassword, MSSQL_parameters.ErrorLevel, MSSQL_parameters.RegistryLog, MSSQL_parameters.MailFrom, MSSQL_parameters.SSLTSL, MSSQL_parameters.Guid, MSSQL_parameters.MSSqlIstance, MSSQL_parameters.SQLUser, Sql_password, MSSQL_parameters.KEY, AppStrings.DefaultFlag, MSSQL_parameters.Domain_AD, MSSQL_parameters.Admin_AD, AD_password, MSSQL_parameters.Pooling_minutes, MSSQL_parameters.Antivirus, MSSQL_parameters.SQLPort)
                        myCommandCreate.Connection.Close()
                    Catch ex As Exception
                        Logger.Log(Logger.ErrorLevel.LOG_ERR, String.Format(AppStrings.LogFormat, Environment.NewLine, DateTime.Now, AppStrings.CreateTablesError & ex.Message.ToString), 0)
                        Console.WriteLine(AppStrings.CreateDbError & ex.Message.ToString)
                        Return
                    End Try

                    ' The restart is reached only after the database, tables and configuration
                    ' were all created without error.
                    MsgBox(AppStrings.RestartMessage, vbOKOnly, AppStrings.RestartTitle)
                    System.Threading.Thread.Sleep(3000)
                    Application.Restart()
                End If
            Catch ex As Exception
            End Try
            ' SQL Server mode returns here, so the file branch below runs only when Is_MSSQL is
            ' False.
            con.Close()
            Return
        End If

        Dim ElencoFile As System.IO.FileInfo = New System.IO.FileInfo(Path_)
        If Not ElencoFile.Exists Then
            con.Open()
            Create_Table()

            Logger.Log(Logger.ErrorLevel.LOG_INFO, String.Format(AppStrings.LogFormat, Environment.NewLine, DateTime.Now, AppStrings.DbCreatedLog), 0)
            ' Here the file database also receives the version variable before its default
            ' configuration.
            AddTabVar(AppStrings.VersionVarName, AppStrings.VersionVarValue, AppStrings.DefaultFlag)

            SetConfig(AppStrings.DefaultServerPort, AppStrings.DefaultDaysToKeep, AppStrings.DefaultFlag, AppStrings.Blank, 25, AppStrings.Blank, AppStrings.Blank, AppStrings.DefaultErrorLevel, AppStrings.DefaultFlag, AppStrings.Blank, AppStrings.DefaultFlag, AppStrings.Blank, AppStrings.Blank, AppStrings.Blank, AppStrings.Blank, AppStrings.Blank, AppStrings.DefaultFlag, AppStrings.Blank, AppStrings.Blank, AppStrings.Blank, AppStrings.DefaultPooling, AppStrings.Blank, AppStrings.DefaultSqlPort)
            con.Close()
        End If

    End Sub

#End Region

End Class
