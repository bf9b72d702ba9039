' These xUnit tests exercise Database against a real SQLite file. Each test runs on a fresh store
' that the constructor creates in its own temporary folder, and Dispose deletes that folder. The
' tests call Database's public methods, then check the results through those methods or through
' the Rows helper, which reads the file over an independent connection. Values that Database keeps
' encrypted are built with Enc, which uses the same AES_Encryptor and db.pippa key, so expected
' text can be compared directly with stored text. Exec adds triggers or raw rows so the tests can
' force refused writes and odd data.
Imports System.IO
Imports System.Data.SQLite
Imports CommonLibrary
Imports Xunit

' The store and settings jobs of Database (issues 4 and 5): each test opens a new store in its own folder.
Public Class DatabaseStoreTests
    Implements IDisposable

    ''' <summary>
    ''' A GUID without dashes makes each folder name unique, so tests never share or reuse a store
    ''' file; xUnit builds a new class instance for every test, so this runs once per test.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "d1-store-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly db As Database
    Private ReadOnly aes As New AES_Encryptor()

    ''' <summary>
    ''' The order matters: create the folder, pass it to TEST_SetDatabaseDirectory, reset the cached
    ''' instances, and only then call GetInstance, so the instance is built on the new, empty
    ''' folder.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
        Database.TEST_SetDatabaseDirectory(dir)
        Database.TEST_ResetInstances()
        db = Database.GetInstance(False, Nothing)
    End Sub

    ''' <summary>
    ''' Resets the instances before deleting the folder so the store file is not held by a cached
    ''' Database when the recursive delete runs.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Database.TEST_ResetInstances()
        Directory.Delete(dir, True)
    End Sub

    Private ReadOnly Property StoreFile As String
        Get
            Return Path.Combine(dir, db.DatabaseFilename)
        End Get
    End Property

    ' Reads the store file directly: first column of every row.
    Private Function Rows(sql As String) As List(Of String)
        Dim result As New List(Of String)
        ' Opens a separate connection on every call instead of using Database's own, so each
        ' assertion sees what was actually written to the file.
        Using c As New SQLiteConnection("Data Source=" & StoreFile)
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = sql
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        result.Add(r(0).ToString())
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    Private Sub Exec(sql As String)
        Using c As New SQLiteConnection("Data Source=" & StoreFile)
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Function Enc(text As String) As String
        ' Tests compare Enc output with stored columns, which relies on the same text and key
        ' always producing the same ciphertext.
        Return aes.AES_Encrypt(text, db.pippa)
    End Function

    ''' <summary>
    ''' Fills the 23 positional string arguments of SetConfig with fixed values, so each test only
    ''' picks the SQL instance, the SQL password and the key.
    ''' </summary>
    Private Function SetConfigWith(mssqlInstance As String, sqlPassword As String, key As String) As Boolean
        Return db.SetConfig("9000", "45", "True", "smtp.example.org", "587", "mailer", "mailpw", "3", "True", "it@example.org", "True",
                            "G-1", mssqlInstance, "sa", sqlPassword, key, "True", "corp", "adm", "adpw", "15", "Defender", "1444")
    End Function

    <Fact>
    Public Sub NewStore_HasEveryTable_AndReadsAsNewestVersion()
        ' sqlite_sequence is left out because SQLite creates it on its own for AUTOINCREMENT
        ' tables, so it is not one of the store's own objects.
        Dim tables = Rows("SELECT name FROM sqlite_master WHERE type IN ('table', 'view') AND name <> 'sqlite_sequence'")
        For Each name In {"Alert", "alert_user", "Computer", "COMPUTER_DEVICE_PRINTER", "COMPUTER_DEVICE_SHARE", "COMPUTER_OS",
                          "COMPUTER_SERVICE", "Config", "Connected", "ConsoleLog", "dasboard", "dasboard_detail", "DbVersion", "Disk",
                          "Display", "exclusion", "IANA", "IAT_Credential", "IAT_Report_Password", "IAT_User", "license", "machine",
                          "MIB", "monitor_process", "monitor_software", "Network", "Note", "OID", "PhysicalDisk", "Preference",
                          "Process", "Processor", "r_exclude_computer_software", "Reference", "Report", "SAM", "SAM_TARGET",
                          "Schedule", "Security", "Smnp_Oid", "Smnp_OidValue", "Software", "software_pc", "SoftwarePc", "SoftwarePcT",
                          "Startup", "Syslog", "SyslogConfig", "TabVar", "user", "USER_LOCAL", "v_software_versions", "version", "Video"}
            Assert.Contains(name, tables)
        Next
        ' The count check makes sure no extra table or view exists beyond the 54 names listed
        ' above.
        Assert.Equal(54, tables.Count)
        ' A new store is expected to hold exactly one Config row, with the default port 8080.
        Assert.Equal({"8080"}, Rows("SELECT ServerPort FROM Config"))
        Assert.EndsWith(" KB", db.GetDBSize())

        ' Taking the file bytes first lets the test prove that UpdateDB at the current version
        ' ("1351") writes nothing at all.
        Dim before = File.ReadAllBytes(StoreFile)
        Assert.Equal("1351", db.GetDbVersion().ToString())
        Assert.Equal(1351, CInt(db.UpdateDB(db.GetDbVersion())))
        Assert.Equal(before, File.ReadAllBytes(StoreFile))
    End Sub

    <Fact>
    Public Sub SecondStart_OpensTheStoreWithoutChange()
        ' Saves a config first so the reopened instance has something non-default (port 9000) to
        ' read back.
        Assert.True(SetConfigWith("", Enc("pw"), ""))
        Dim before = File.ReadAllBytes(StoreFile)

        ' After the reset, GetInstance must return a new object (checked by NotSame), which opens
        ' the existing file instead of creating one, and its UpdateDB must leave the bytes
        ' unchanged.
        Database.TEST_ResetInstances()
        Dim again = Database.GetInstance(False, Nothing)
        again.UpdateDB(again.GetDbVersion())

        Assert.NotSame(db, again)
        Assert.Equal(before, File.ReadAllBytes(StoreFile))
        Assert.Equal("9000", again.GetConfig().ServerPort.ToString())
    End Sub

    <Fact>
    Public Sub Config_RoundTrip_DecryptsTheSqlPassword()
        ' The SQL password and the key are both passed encrypted; on read-back only SQLPassword
        ' comes out decrypted, while KEY still needs AES_Decrypt.
        Assert.True(SetConfigWith("DBHOST\SQL", Enc("s3cret"), Enc("LIC-1")))

        Dim cfg = db.GetConfig()
        ' Even after SetConfig, Config must still hold a single row, so saving updates that row
        ' instead of adding one.
        Assert.Equal({"1"}, Rows("SELECT COUNT(*) FROM Config"))
        Assert.Equal("s3cret", cfg.SQLPassword)
        Assert.Equal("LIC-1", aes.AES_Decrypt(cfg.KEY, db.pippa))
        Assert.Equal({"9000", "45", "smtp.example.org", "587", "mailer", "mailpw", "3", "True", "it@example.org", "True", "DBHOST\SQL",
                      "sa", "G-1", "True", "corp", "adm", "adpw", "15", "Defender", "1444"},
                     {cfg.ServerPort, cfg.MaxDayToKeep, cfg.SmtpServer, cfg.SmtpPort, cfg.SmtpUser, cfg.SmtpPassword, cfg.ErrorLevel,
                      cfg.RegistryLog, cfg.MailFrom, cfg.SSLTSL, cfg.MSSqlIstance, cfg.SQLUser, cfg.Guid, cfg.Persistence, cfg.Domain_AD,
                      cfg.Admin_AD, cfg.Password_AD, cfg.Pooling_minutes, cfg.Antivirus, cfg.SQLPort}.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub GetConfig_NamesThisMachinesSqlInstanceLocally_UnlessOriginalIsAsked()
        ' Stores an instance name built from this machine's name. GetConfig() should show it as
        ' ".\SQLEXPRESS", while GetConfig(True) returns the stored text unchanged.
        SetConfigWith(Environment.MachineName & "\SQLEXPRESS", Enc("pw"), "")

        Assert.Equal(".\SQLEXPRESS", db.GetConfig().MSSqlIstance)
        Assert.Equal(Environment.MachineName & "\SQLEXPRESS", db.GetConfig(True).MSSqlIstance)
    End Sub

    <Fact>
    Public Sub TabVar_AddGetUpdateRemove()
        Assert.True(db.AddTabVar("SCAN_RANGE", "IP", "10.0.0.1-10.0.0.9"))
        ' Two values under the same group and field are both kept, so AddTabVar adds rows rather
        ' than overwriting.
        db.AddTabVar("SCAN_RANGE", "IP", "10.0.1.1-10.0.1.9")
        db.AddTabVar("SCAN_OPTION", "SUBNET", "True")

        Assert.Equal({"10.0.0.1-10.0.0.9", "10.0.1.1-10.0.1.9"}, db.GetTabVar("SCAN_RANGE", "IP", Nothing, Nothing).Select(Function(v) v.Value.ToString()))
        ' UpdateTabVar returns the number of changed rows, which is 1 here because
        ' SCAN_OPTION/SUBNET has one row.
        Assert.Equal(1, db.UpdateTabVar("SCAN_OPTION", "SUBNET", "False"))
        Assert.Equal("False", db.GetTabVar("SCAN_OPTION", "SUBNET")(0).Value)
        ' Removing by group, field and value deletes only the matching range. ClearTabVar then
        ' empties SCAN_RANGE while SCAN_OPTION keeps its row.
        Assert.True(db.RemoveTabVar("SCAN_RANGE", "IP", "10.0.0.1-10.0.0.9"))
        Assert.Equal({"10.0.1.1-10.0.1.9"}, db.GetTabVar("SCAN_RANGE").Select(Function(v) v.Value.ToString()))
        Assert.True(db.ClearTabVar("SCAN_RANGE"))
        Assert.Empty(db.GetTabVar("SCAN_RANGE"))
        Assert.Single(db.GetTabVar("SCAN_OPTION"))
    End Sub

    <Fact>
    Public Sub TabVar_ValueFilters_LikeExactAndQuoted_AndRemoveNeedsAField()
        db.AddTabVar("SNMPV3", "userA", "O'Brien")
        db.AddTabVar("SNMPV3", "userP", "PRIV|x")
        db.AddTabVar("SNMPV3", "userX", "PRIVATE")

        ' A value with a single quote must match exactly, so the value reaches the query without
        ' breaking it.
        Assert.Equal({"O'Brien"}, db.GetTabVar("SNMPV3", Nothing, "O'Brien").Select(Function(v) v.Value.ToString()))
        ' "PRIV%" works as a LIKE pattern and matches both PRIV rows. The trailing "Field"
        ' argument sorts them so the expected order is userP, userX.
        Assert.Equal({"userP", "userX"}, db.GetTabVar("SNMPV3", Nothing, "PRIV%", Nothing, "Field").Select(Function(v) v.Field.ToString()))
        ' "PRIV|x" contains no wildcard and matches only userP, not PRIVATE.
        Assert.Equal({"userP"}, db.GetTabVar("SNMPV3", Nothing, "PRIV|x").Select(Function(v) v.Field.ToString()))
        ' UpdateFieldTabVar renames the field of the row whose value is "PRIV|x" from userP to
        ' userQ and reports one changed row.
        Assert.Equal(1, db.UpdateFieldTabVar("SNMPV3", "userQ", "PRIV|x"))
        Assert.Equal("PRIV|x", db.GetTabVar("SNMPV3", "userQ")(0).Value)

        ' With an empty field and value, RemoveTabVar returns False and deletes nothing; the next
        ' line checks that all three rows remain.
        Assert.False(db.RemoveTabVar("SNMPV3", "", ""))
        Assert.Equal(3, db.GetTabVar("SNMPV3").Count)
        ' Purging with "PRIV" removes the userQ and userX rows, whose values begin with PRIV, and
        ' leaves only userA.
        Assert.True(db.PurgeTabVarAlert("", "", "PRIV"))
        Assert.Equal({"userA"}, db.GetTabVar("SNMPV3").Select(Function(v) v.Field.ToString()))
        Assert.Equal(1, db.UpdateValueTabVar("SNMPV3", "O'Hara"))
        Assert.Equal("O'Hara", db.GetTabVar("SNMPV3", "userA")(0).Value)
    End Sub

    <Fact>
    Public Sub Credentials_StoreFindByTypeAndId_AndCountForCheckLogin()
        ' On an empty store checkLogin is False. It turns True once a credential exists and False
        ' again after that credential is deleted.
        Assert.False(db.checkLogin())
        Dim ssh = Enc("SSH")
        Assert.True(db.SetCredential(Enc("root"), Enc("rootpw"), ssh, "1", "host1"))

        ' Looks up by the encrypted type. The result has five entries: entry 0 is the row ID and
        ' entry 1 the encrypted username, as the next asserts show.
        Dim byType = db.GetCredentiaByTpy(ssh)
        Assert.Equal(5, byType.Count)
        Assert.Equal("root", aes.AES_Decrypt(byType(1), db.pippa))
        Assert.Equal("rootpw", aes.AES_Decrypt(db.GetCredentiaByID(byType(0))(1), db.pippa))
        ' GetLoginTPY returns the password already decrypted, unlike GetCredentiaByID, whose entry
        ' 1 still needs AES_Decrypt.
        Assert.Equal("rootpw", db.GetLoginTPY(CInt(byType(0))))
        Assert.True(db.checkLogin())

        Assert.True(db.DeleteCredentialByDesc(Enc("root"), ssh, "host1"))
        Assert.False(db.checkLogin())
    End Sub

    <Fact>
    Public Sub SetCredential_UpdatesTheSameLogin_AndAddsAnotherDescription()
        db.SetCredential("ops", Enc("one"), "ADMIN", "1", "first")
        ' Repeating the same user, type and description adds no row, while the new description
        ' "second" on the next line adds one, which leaves exactly two rows.
        db.SetCredential("ops", Enc("one"), "ADMIN", "1", "first")
        db.SetCredential("ops", Enc("two"), "ADMIN", "1", "second")
        Assert.Equal({"first", "second"}, Rows("SELECT Description FROM IAT_Credential ORDER BY ID"))

        ' UpdateCredential picks the row by its description. Only "second" changes to three/0,
        ' while "first" keeps one/1.
        Assert.True(db.UpdateCredential("ops", Enc("three"), "ADMIN", "0", "second"))
        Assert.Equal({Enc("one") & "|1", Enc("three") & "|0"}, Rows("SELECT credential || '|' || Enable FROM IAT_Credential ORDER BY ID"))
        ' GetCredentialPass returns the credential of the first row for "ops", still encrypted.
        ' GetCredentialType finds the type from the user together with the credential.
        Assert.Equal(Enc("one"), db.GetCredentialPass("ops"))
        Assert.Equal("ADMIN", db.GetCredentialType("ops", Enc("three")))

        ' DeleteCredential by user and type removes every "ops" ADMIN row, whatever its
        ' description.
        Assert.True(db.DeleteCredential("ops", "ADMIN"))
        Assert.Empty(Rows("SELECT ID FROM IAT_Credential"))
    End Sub

    <Fact>
    Public Sub Credentials_UserAndDescriptionWithQuote_AreSetUpdatedAndDeletedAsGiven()
        ' Quotes in both the username and the description must survive setting, updating and
        ' deleting, with the values stored exactly as given.
        Assert.True(db.SetCredential("O'Brien", Enc("one"), "ADMIN", "1", "Bob's PC"))
        Assert.True(db.SetCredential("O'Brien", Enc("two"), "ADMIN", "1", "Bob's PC")) ' same login: updated
        Assert.Equal({"O'Brien|Bob's PC|" & Enc("two")}, Rows("SELECT username || '|' || Description || '|' || credential FROM IAT_Credential"))
        Assert.True(db.UpdateCredential("O'Brien", Enc("three"), "ADMIN", "0", "Bob's PC"))
        Assert.Equal({Enc("three") & "|0"}, Rows("SELECT credential || '|' || Enable FROM IAT_Credential"))
        Assert.True(db.DeleteCredentialByDesc("O'Brien", "ADMIN", "Bob's PC"))
        Assert.Empty(Rows("SELECT ID FROM IAT_Credential"))

        db.SetCredential("O'Brien", Enc("one"), "SSH", "1", "")
        Assert.True(db.DeleteCredential("O'Brien", "SSH"))
        Assert.Empty(Rows("SELECT ID FROM IAT_Credential"))
    End Sub

    <Fact>
    Public Sub LoginLists_SplitByWhatTheCredentialHolds()
        ' Each description equals the row's expected ID (1, 2, 3), so the expected lists below
        ' hold whichever of the two columns the list methods return.
        db.SetCredential("a", Enc("community-spa"), "T", "1", "1")
        db.SetCredential("b", Enc("plain"), "T", "0", "2")
        db.SetCredential("c", Enc("ilma-key"), "T", "1", "3")

        Assert.Equal({"2"}, CType(db.GetLogin(), List(Of String)))
        Assert.Empty(CType(db.GetLoginClient(), List(Of String)))
        Assert.Equal({"1", "3"}, CType(db.GetLoginAuth(), List(Of String)))
        Assert.Equal({"1"}, CType(db.GetLoginAuthSSH(), List(Of String)))
        Assert.Equal({"1", "3"}, CType(db.GetCredentialToAudit(), List(Of String)))
    End Sub

    <Fact>
    Public Sub SnmpLoginLists_RowWithoutValueDoesNotHideLaterRows()
        ' A raw row with a NULL tpy goes in first. The SNMP lists must skip it and still return
        ' the rows added after it.
        Exec("INSERT INTO IAT_Credential (username, tpy) VALUES ('empty', NULL)")
        db.SetCredential("v2", Enc("x"), Enc("SNMP v1/v2c"), "1", "1")
        db.SetCredential("v3", Enc("x"), Enc("SNMP v3"), "1", "2")
        Assert.Equal({"v2"}, CType(db.GetLoginAuthSNMPV12(), List(Of String)))
        Assert.Equal({"v3"}, CType(db.GetLoginAuthSNMPV3(), List(Of String)))
        Assert.Equal({"v2", "v3"}, CType(db.GetLoginAuthSNMP(), List(Of String)))
    End Sub

    <Fact>
    Public Sub Login_AcceptsTheRightPassword_AndRewritesAnOldFormLogin()
        db.SetCredential("admin", Enc("adminpw"), "ADMIN", "1", "")

        ' A wrong password fails. A right one succeeds and rewrites the old plain username as
        ' encrypted text, and the credential as the encryption of the password wrapped in "a" and
        ' "n".
        Assert.False(db.Login("admin", "wrong"))
        Assert.True(db.Login("admin", "adminpw"))
        Assert.Equal({Enc("admin")}, Rows("SELECT username FROM IAT_Credential"))
        Assert.Equal({Enc("aadminpwn")}, Rows("SELECT credential FROM IAT_Credential"))
        ' A second login still works on the rewritten row and adds no row, so the Single check
        ' holds.
        Assert.True(db.Login("admin", "adminpw"))
        Assert.Single(Rows("SELECT ID FROM IAT_Credential"))
    End Sub

    <Fact>
    Public Sub Schedules_SaveReplaceReadAndDelete()
        Assert.True(db.Setschedule("it@example.org", "Software", "Daily", "1", "8", "30", "all", "100"))
        Assert.True(db.Setschedule("it@example.org", "Audit", "Weekly", "2", "9", "0", "pc", ""))
        ' The same destination, type and frequency as the first schedule replace row 1, which
        ' keeps Id 1 and takes the new day, time, filter and quantity.
        Assert.True(db.Setschedule("it@example.org", "Software", "Daily", "3", "7", "15", "new", "50"))

        ' The Audit schedule was saved with an empty quantity and reads back as 250.
        Assert.Equal({"1|it@example.org|Software|Daily|3|7|15|new|50", "2|it@example.org|Audit|Weekly|2|9|0|pc|250"}, ' no quantity: 250
                     db.Getschedule().Select(Function(s) String.Join("|", s.Id, s.Destination, s.Type, s.Frequency, s.Day, s.Hour, s.Minute, s.filter, s.Scon)))
        Assert.Equal({"pc"}, db.Getschedule("2").Select(Function(s) s.filter.ToString()))

        ' Deleting needs the full set of schedule values; afterwards only the replaced Software
        ' schedule remains.
        Assert.True(db.Deleteschedule("it@example.org", "Audit", "Weekly", "2", "9", "0", "pc"))
        Assert.Equal({"new"}, db.Getschedule().Select(Function(s) s.filter.ToString()))
    End Sub

    <Fact>
    Public Sub Exclusions_UpdateAndDeleteTheRowOfTheNamedFilter()
        Assert.True(db.AddExclusion("KB%", "1", "Windows", "0"))
        db.AddExclusion("Update for%", "1", "Windows", "1")
        Assert.Equal({"1|KB%|1|Windows|0", "2|Update for%|1|Windows|1"}, db.GetExclusion().Select(Function(e) String.Join("|", e.Id, e.Filter, e.Status, e.Enviroment, e.Custom)))
        ' GetExclusion takes a raw WHERE condition, here picking the row whose Custom is 1.
        Assert.Equal({"Update for%"}, db.GetExclusion("Custom = '1'").Select(Function(e) e.Filter.ToString()))

        ' UpdateExclusion finds the row by the old filter "KB%" and gives it filter "KB5%" and
        ' status 0, leaving the other row unchanged.
        Assert.True(db.UpdateExclusion("KB5%", "0", "KB%"))
        Assert.Equal({"KB5%|0", "Update for%|1"}, Rows("SELECT Filter || '|' || Status FROM exclusion ORDER BY ID_Exclusion"))
        Assert.True(db.DeleteExclusion("KB5%"))
        Assert.Equal({"Update for%"}, db.GetExclusion().Select(Function(e) e.Filter.ToString()))
    End Sub

    <Fact>
    Public Sub RefusedWrite_IsReportedAsFailure()
        ' The triggers make the exclusion insert and the Config and Computer updates abort. The
        ' Computer row is inserted before its trigger exists, so the warranty and purchase date
        ' updates have a row to try.
        Exec("CREATE TRIGGER refuse_exclusion BEFORE INSERT ON exclusion BEGIN SELECT RAISE(ABORT, 'refused'); END;" &
             "CREATE TRIGGER refuse_config BEFORE UPDATE ON Config BEGIN SELECT RAISE(ABORT, 'refused'); END;" &
             "INSERT INTO Computer (Id, ComputerName) VALUES (1, 'PC1');" &
             "CREATE TRIGGER refuse_computer BEFORE UPDATE ON Computer BEGIN SELECT RAISE(ABORT, 'refused'); END;")

        ' Every refused write must come back as False instead of an exception, and Config must
        ' keep its default port 8080.
        Assert.False(db.AddExclusion("KB%", "1", "Windows", "0"))
        Assert.False(SetConfigWith("", Enc("pw"), ""))
        Assert.Equal("8080", db.GetConfig().ServerPort)
        Assert.False(db.UpdateWarranty("3", 1))
        Assert.False(db.UpdatePurchaseDate("1700000000", 1))
    End Sub

    ' FastUpdate (private): the batched writes of the store's re-encryption.
    Private Sub FastUpdate(sql As String)
        Try
            ' FastUpdate is not public, so it is called by reflection. The
            ' TargetInvocationException wrapper is removed so callers see the exception that
            ' FastUpdate itself raised.
            GetType(Database).GetMethod("FastUpdate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(db, {sql})
        Catch ex As Reflection.TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub

    <Fact>
    Public Sub FastUpdate_WritesABatch_AndReportsARefusedWrite()
        ' Both statements of the batch run in order: the first sets "1", the second appends "2",
        ' which gives "12".
        FastUpdate("UPDATE Config SET ServerPort = '1'; UPDATE Config SET ServerPort = ServerPort || '2'")
        Assert.Equal({"12"}, Rows("SELECT ServerPort FROM Config"))
        Dim before = Rows("SELECT ServerPort || '|' || MaxDayToKeep FROM Config")

        Exec("CREATE TRIGGER refuse_config BEFORE UPDATE ON Config BEGIN SELECT RAISE(ABORT, 'refused'); END;")
        Assert.ThrowsAny(Of Exception)(Sub() FastUpdate("UPDATE Config SET ServerPort = '3'"))
        ' The trigger fires on any update of Config, so both batches fail at their first
        ' statement. The check after the trigger is dropped shows that neither batch changed port
        ' or retention.
        Assert.ThrowsAny(Of Exception)(Sub() FastUpdate("UPDATE Config SET MaxDayToKeep = '4'; UPDATE Config SET ServerPort = '3'"))
        Exec("DROP TRIGGER refuse_config")
        Assert.Equal(before, Rows("SELECT ServerPort || '|' || MaxDayToKeep FROM Config"))
    End Sub

    <Fact>
    Public Sub SamAndReferences_AddReadUpdateDelete()
        Assert.True(db.AddSAM("Office%", "1", "Office", "Windows", "suite", "Licence", "1", "2", "Device"))
        db.AddSAM("Visio%", "1", "Visio", "Windows", "draw", "Licence", "1", "2", "User")
        ' The last argument "1" selects SAM Id 1, so the Office row takes all the new values and
        ' Visio stays as it was.
        Assert.True(db.UpdateSAM("Office 2021%", "0", "Office 2021", "suite", "Subscription", "2", "4", "User", "1"))
        Dim sam = db.GetSAM()(0)
        Assert.Equal({"1", "Office 2021%", "Office 2021", "Subscription", "2", "4", "User"},
                     {sam.Id, sam.Filter, sam.Name, sam.Type, sam.Multiplier, sam.Core, sam.Mode}.Select(Function(v) v.ToString()))

        ' The purchase field reads back as the epoch of the start date from
        ' ManagementDate.DateTimeToEpoch. The False flag is stored as "0".
        Assert.True(db.AddReference(1, 10, New DateTime(2024, 1, 15), New DateTime(2027, 1, 15), "C-1", "Vendor", "100", "", "n", "INV-1", False))
        db.AddReference(2, 5, New DateTime(2024, 1, 15), New DateTime(2025, 1, 15), "C-2", "Vendor", "", "7", "n", "INV-2", True)
        db.AddReference(2, 6, New DateTime(2024, 1, 15), New DateTime(2025, 1, 15), "C-3", "Vendor", "", "", "n", "INV-3", False)
        Dim ref = db.GetReference()(0)
        Assert.Equal({"10", CStr(ManagementDate.DateTimeToEpoch(New DateTime(2024, 1, 15))), "100", "0"},
                     {ref.Qty, ref.Phurchase, ref.PurcahaseCost, ref.NotCount}.Select(Function(v) v.ToString()))
        ' An empty purchase cost is stored as 0, while the maintenance cost "7" is kept.
        Assert.Equal({"0|7"}, Rows("SELECT PurchaseCost || '|' || MantenanceCost FROM Reference WHERE ContractNumber = 'C-2'"))

        ' The row is found by SAM Id 1 together with the old contract number "C-1", then updated
        ' with the new contract, invoice and NotCount values.
        Assert.True(db.UpdateReference(1, 12, New DateTime(2024, 2, 1), New DateTime(2028, 2, 1), "C-1b", "V2", "200", "20", "m", "LIC", "C-1", "1"))
        Assert.Equal({"12|C-1b|LIC|1"}, Rows("SELECT Qty || '|' || ContractNumber || '|' || InvoiceReference || '|' || NotCount FROM Reference WHERE Id_SAM = 1"))
        Assert.True(db.DeleteReference(2, "C-2"))
        Assert.Equal({"C-1b", "C-3"}, Rows("SELECT ContractNumber FROM Reference ORDER BY Id_Reference"))
        ' With no contract number, DeleteReference removes the remaining reference rows of SAM 2,
        ' here C-3.
        db.DeleteReference(2, Nothing)
        Assert.Equal({"C-1b"}, Rows("SELECT ContractNumber FROM Reference"))

        db.DeleteSAM(2)
        Assert.Equal({"1"}, db.GetSAM().Select(Function(s) s.Id.ToString()))
    End Sub

    <Fact>
    Public Sub SamTargets_ReplaceTheTargetsOfOneSam()
        Dim software = New ITAssetTool.DataType.Software(7, "Office", "16", "Microsoft", "", 0)
        Dim targets As New Dictionary(Of Integer, List(Of String)) From {{1, New List(Of String) From {"PC-01", "42"}}}
        ' The same software and target list is recorded under SAM 3 and SAM 4, so later changes to
        ' SAM 3 can be checked against SAM 4.
        db.AddTargetIfNotExists(3, New Object() {software}, "Computer", targets, False)
        db.AddTargetIfNotExists(4, New Object() {software}, "Computer", targets, False)
        Assert.Equal({"PC-01", "42"}, db.GetTargetStrict(3, 7, "Computer"))

        targets(1) = New List(Of String) From {"PC-02"}
        ' Calling again for SAM 3 with a new list replaces its targets, so only PC-02 is left.
        db.AddTargetIfNotExists(3, New Object() {software}, "Computer", targets, False)
        Assert.Equal({"PC-02"}, db.GetTarget(3, "Computer"))

        db.DeleteTargetSAM(3)
        Assert.Empty(db.GetTarget(3, "Computer"))
        ' After SAM 3's targets are deleted, removing every target of SAM 4 must leave SAM_TARGET
        ' empty.
        db.RemoveAllTarget(4, Nothing)
        Assert.Empty(Rows("SELECT Id FROM SAM_TARGET"))
    End Sub

    <Fact>
    Public Sub Notes_AddReadDelete()
        Assert.True(db.AddNote("1", "Computer", "Info", "new disk"))
        Assert.True(db.AddNote("2", "Software", "Info", "approved"))
        Dim notes = db.GetNote().OrderBy(Function(n) CInt(n.Id))
        Assert.Equal({"1|Computer|Info|new disk|1", "2|Software|Info|approved|2"},
                     notes.Select(Function(n) String.Join("|", n.Id_Computer, n.DBTable, n.Type, n.Message, n.Id)))
        ' GetLastId reports the highest ID in Note, which is 2 after two inserts.
        Assert.Equal(2L, CLng(db.GetLastId("Note")))

        ' Uses the date of the first note (Computer) to delete the Software note, so the test
        ' expects both notes to carry the same stored date and DeleteNote to match on table and
        ' date.
        Dim noteDate = ManagementDate.EpochToDateTime(notes(0).DatePC)
        Assert.True(db.DeleteNote("Software", noteDate))
        Assert.Equal({"Computer"}, Rows("SELECT DBTable FROM Note"))
    End Sub

    <Fact>
    Public Sub MemoryBackup_IsACopyOfThisStore()
        db.AddNote("1", "Computer", "Info", "kept")
        ' Rows deleted through the in-memory connection must not reach the file, which shows the
        ' memory store is a separate copy.
        Dim mem As SQLiteConnection = db.GetDBMemoryBackupConnection()
        Using cmd = mem.CreateCommand()
            cmd.CommandText = "SELECT Message FROM Note"
            Assert.Equal("kept", cmd.ExecuteScalar())
            cmd.CommandText = "DELETE FROM Note"
            cmd.ExecuteNonQuery()
        End Using
        mem.Close()
        Assert.Equal({"kept"}, Rows("SELECT Message FROM Note"))
    End Sub

    <Fact>
    Public Sub Vacum_GivesFreePagesBack()
        ' Inserts 400 notes of 4000 hex characters each (hex doubles the 2000 random bytes) and
        ' then deletes them, which leaves many free pages in the file.
        Exec("WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 400) INSERT INTO Note (Message) SELECT hex(randomblob(2000)) FROM n;" &
             "DELETE FROM Note;")
        Dim size = New FileInfo(StoreFile).Length
        Assert.NotEqual({"0"}, Rows("PRAGMA freelist_count"))

        ' After Vacum, the free-page count must be 0 and the file smaller than before.
        db.Vacum()
        Assert.Equal({"0"}, Rows("PRAGMA freelist_count"))
        Assert.True(New FileInfo(StoreFile).Length < size)
    End Sub

End Class
