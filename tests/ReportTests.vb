Imports System.IO
Imports CommonLibrary
Imports CommonLibrary.ITAssetTool.DataType
Imports MimeKit
Imports ReportEngine
Imports Xunit

''' <summary>
''' One store, filled through Database as the scanner fills it: two computers with their user, OS,
''' processes and software (PC-ALPHA1 inventoried twice, a day apart), and audit events. The config
''' points the mail at the SMTP server of stubs/smtp (127.0.0.1:18025, Maildir $PEERS/mail).
''' </summary>
Public Class ReportStore
    Implements IDisposable
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "itat-report-tests")
    Public ReadOnly Mail As String = Path.Combine(If(Environment.GetEnvironmentVariable("PEERS"), "/tmp/itat-peers"), "mail", "new")
    Public ReadOnly Day1 As Integer = ManagementDate.DateTimeToEpoch(Now.AddDays(-1))
    Public ReadOnly Day2 As Integer = ManagementDate.DateTimeToEpoch(Now)
    Public Ids(2) As Long
    Public Shared ReadOnly Reports As String = AppDomain.CurrentDomain.BaseDirectory & "Reports"

    Public Sub New()
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
        Directory.CreateDirectory(Dir)
        ' The reports save to BaseDirectory & "Reports\" (a folder the set-up of the program makes); under
        ' the xunit runner BaseDirectory has no closing separator, so the folder sits beside bin/Debug.
        Directory.CreateDirectory(Reports)
        ' The logo the reports draw beside the program (named by a hidden text): a grey strip, so that the header's
        ' height does not follow the missing-image placeholder, whose text names the folder.
        Dim logo = AppDomain.CurrentDomain.BaseDirectory & Text(20)
        Directory.CreateDirectory(Path.GetDirectoryName(logo))
        File.WriteAllBytes(logo, Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAABAAAAABCAIAAABYG7kIAAAADElEQVR4nGNoIBEAAExPGAEBW57CAAAAAElFTkSuQmCC"))
        Dim db = Open()
        db.SetConfig("", "30", "", "127.0.0.1", "18025", "", "", "7", "False", "reports@example.test", "False", "", "", "", "", "", "False", "example.test", "", "", "5", "", "")
        Inventory(db, 1, Day1, {"zlib1g", "openssl"})
        Inventory(db, 2, Day1, {"openssl"})
        Inventory(db, 1, Day2, {"openssl", "curl", "libcurl4"})
        db.AddEvento("PC-ALPHA1", New Evento(Ids(1), "4624", "Security", "Audit Success", "An account logged on", "user1", "EXAMPLE", "", "logon", Day2, Now.ToString(), 0))
        db.AddEvento("PC-ALPHA2", New Evento(Ids(2), "4625", "System", "Audit Failure", "An account failed to log on", "user2", "EXAMPLE", "", "logon", Day2, Now.ToString(), 0))
        ' The change report's states come from the version, licence and process settings that
        ' CheckStatusSoftwareT reads (no Database call writes them): curl and openssl allowed (new and
        ' currently installed), zlib1g licensed and not allowed (removed); none runs a scanned process.
        ' The print report counts approvals in a table named by one of its hidden texts, which the
        ' store therefore lacks: it is made here under that name (curl approved on PC-ALPHA1). The SAM
        ' report finds installed software through the table user, which no Database call fills: each
        ' computer's user is kept there for the software of its last scan.
        Exec("INSERT INTO license (Id, Name) VALUES (1, 'L1')",
             "INSERT INTO version (id_software, status_license, allowed) SELECT Id, CASE Name WHEN 'zlib1g' THEN 1 ELSE 0 END, CASE Name WHEN 'zlib1g' THEN 0 ELSE 1 END FROM Software",
             "UPDATE Software SET ALLOW_PROCESS = (SELECT MIN(Id) FROM Process)",
             "CREATE TABLE " & Text(104) & " (Id INTEGER PRIMARY KEY, id_computer INTEGER, id_software INTEGER)",
             "INSERT INTO " & Text(104) & " (id_computer, id_software) SELECT " & Ids(1) & ", Id FROM Software WHERE Name = 'curl'",
             "INSERT INTO user (Id_Computer, user_origin, user_ass, Id_Software) SELECT sp.Id_Computer, c.Computer_User, c.Computer_User, sp.Id_Software FROM SoftwarePc sp INNER JOIN Computer c ON c.Id = sp.Id_Computer" &
             " WHERE sp.Date = (SELECT MAX(Date) FROM SoftwarePc l WHERE l.Id_Computer = sp.Id_Computer)")
        db.AddTabVar(Text(47), Text(65), "False") ' full recording (elabora_report reads it unchecked)
    End Sub

    Private Sub Exec(ParamArray sql As String())
        Using c As New System.Data.SQLite.SQLiteConnection("Data Source=" & Path.Combine(Dir, "AssetTool.db"))
            c.Open()
            For Each q In sql
                Using cmd = c.CreateCommand()
                    cmd.CommandText = q
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>One computer's inventory in the order the SMNP scan stores it (Module1).</summary>
    Private Sub Inventory(db As Database, n As Integer, day As Integer, packages As String())
        Dim pc = New Computer("PC-ALPHA" & n, "", "example.test", "Maker" & n, "Model" & n, "8192", "SER" & n, "1", "", "", "x64", "", "", "", day, 0, "", "", 0, 0, "", "", "", "", TimeSpan.FromHours(3))
        Dim user = New IATUser(0, "user" & n, "example.test", "Member", "10.0.0." & n, "", True)
        db.AddComputer(pc, New List(Of Antivirus), day, user)
        Ids(n) = db.Get_Last_Id_ComputerName(pc.ComputerName)
        db.AddUser(Ids(n), user.Username, user.Domain, user.DomainRole, user.IP, day, user.LastPasswdSet, True)
        db.AddOS(Ids(n), New IATOperatingSystem(Ids(n), If(n = 1, "Debian GNU/Linux 12", "Ubuntu 22.04 LTS"), If(n = 1, "12.5", "22.04"), "", "64", "", day, 0), day)
        Dim procs = New List(Of IATProcess) From {New IATProcess(Ids(n), If(n = 1, "sshd", "nginx"), "5120", day)}
        Dim sw = packages.Select(Function(p) New Software(p, "1.0." & n, "Debian", "", True)).ToList()
        db.AddSoftwareAndProcessIfNotExists(day, Ids(n), sw, procs)
        db.AddSoftwareIfNotExists(Ids(n), day, sw, False, False)
    End Sub

    ''' <summary>A hidden text of the report engine, read through its own accessor (never spelled here).</summary>
    Public Shared Function Text(n As Integer) As String
        Return CStr(GetType(Report).Assembly.GetType("App.Resources.TextResources").GetMethod("GetText" & n).Invoke(Nothing, Nothing))
    End Function

    ''' <summary>This store, with both shared instances (Database's and the DatabasePassword the reports open) forgotten.</summary>
    Public Function Open() As Database
        Database.TEST_SetDatabaseDirectory(Dir)
        Database.TEST_ResetInstances()
        GetType(DatabasePassword).GetField("instance_", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).SetValue(Nothing, Nothing)
        Return Database.GetInstance(False, Nothing)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Database.TEST_ResetInstances()
        GetType(DatabasePassword).GetField("instance_", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).SetValue(Nothing, Nothing)
        Directory.Delete(Dir, True)
    End Sub
End Class

Public Class ReportTests
    Implements IClassFixture(Of ReportStore)

    Const Admin = "admin@example.test"
    ReadOnly store As ReportStore
    ReadOnly db As Database

    Public Sub New(store As ReportStore)
        Me.store = store
        db = store.Open()
    End Sub

    Private Shared Function Text(n As Integer) As String
        Return ReportStore.Text(n)
    End Function

    ''' <summary>Files of the messages the SMTP server has received.</summary>
    Private Function Mails() As String()
        Return Directory.GetFiles(store.Mail)
    End Function

    ''' <summary>Messages received since the list of files given.</summary>
    Private Function MailSince(before As String()) As List(Of MimeMessage)
        Return Mails().Except(before).Select(Function(f) MimeMessage.Load(f)).ToList()
    End Function

    ''' <summary>
    ''' Runs a report; returns the text of the PDF it saved (pdftotext) and the mail that carried it,
    ''' Nothing when none came. A mail must carry exactly that PDF, from and to the configured addresses.
    ''' </summary>
    Private Function Run(report As Action) As (Pdf As String, Mail As MimeMessage)
        Dim before = Mails(), pdfs = Directory.GetFiles(ReportStore.Reports, "*.pdf")
        report()
        Dim pdf = New FileInfo(Directory.GetFiles(ReportStore.Reports, "*.pdf").Except(pdfs).Single())
        Dim p = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & pdf.FullName & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim txt = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Dim mail = MailSince(before).SingleOrDefault()
        If mail IsNot Nothing Then
            Dim part = mail.Attachments.OfType(Of MimePart).Single()
            Assert.EndsWith(pdf.Name, part.FileName)
            Using ms As New MemoryStream
                part.Content.DecodeTo(ms)
                Assert.Equal(File.ReadAllBytes(pdf.FullName), ms.ToArray())
            End Using
            Assert.Equal(Admin, mail.To.Mailboxes.Single().Address)
            Assert.Equal("reports@example.test", mail.From.Mailboxes.Single().Address)
        End If
        Return (txt, mail)
    End Function

    ''' <summary>Each row: its cells in order on one line of the PDF's text.</summary>
    Private Shared Function Row(ParamArray cells As String()) As String
        Return "(?m)^ *" & String.Join(" +", cells.Select(Function(c) System.Text.RegularExpressions.Regex.Escape(c))) & "( |$)"
    End Function

    Private Shared Sub Shows(pdf As String, ParamArray rows As String()())
        For Each r In rows
            Assert.Matches(Row(r), pdf)
        Next
    End Sub

    <Fact>
    Public Sub Software_lists_the_stored_software_and_is_mailed()
        Dim r = New Report With {.PopulatedSoftwares = db.GetSoftware(Nothing, Nothing, Nothing, False)}
        Dim res = Run(Sub() r.docToPDF_Software(Admin))
        Shows(res.Pdf, {"zlib1g", "Debian", "1.0.1"}, {"openssl", "Debian", "1.0.1"}, {"openssl", "Debian", "1.0.2"}, {"curl", "Debian", "1.0.1"})
        Assert.NotNull(res.Mail)
    End Sub

    <Fact>
    Public Sub User_lists_the_users_of_both_computers_and_is_mailed()
        Dim r = New Report With {.PopulatedUsers = db.GetUser()}
        Dim res = Run(Sub() r.docToPDF_User(Admin))
        Shows(res.Pdf, {store.Ids(1).ToString, "user1", "example.test", "Member", "10.0.0.1"}, {store.Ids(2).ToString, "user2", "example.test", "Member", "10.0.0.2"})
        Assert.NotNull(res.Mail)
    End Sub

    <Fact>
    Public Sub Process_lists_the_processes_and_is_mailed()
        Dim r = New Report With {.PopulatedProcess = db.GetProcess()}
        Dim res = Run(Sub() r.docToPDF_Process(Admin))
        Shows(res.Pdf, {store.Ids(1).ToString, "sshd", "5120"}, {store.Ids(2).ToString, "nginx", "5120"})
        Assert.NotNull(res.Mail)
    End Sub

    <Fact>
    Public Sub OS_lists_each_computers_system_and_is_mailed()
        Dim r = New Report With {.PopulatedOS = db.GetOs()}
        Dim res = Run(Sub() r.docToPDF_OS(Admin))
        Shows(res.Pdf, {"PC-ALPHA1", "Debian GNU/Linux 12", "64", "12.5"}, {"PC-ALPHA2", "Ubuntu 22.04 LTS", "64", "22.04"})
        Assert.NotNull(res.Mail)
    End Sub

    <Fact>
    Public Sub Audit_lists_the_events_and_is_mailed()
        Dim r = New Report With {.PopulatedAudit = db.GetEvento()}
        Dim res = Run(Sub() r.DocToPDF_Audit("", Admin))
        Shows(res.Pdf, {"PC-ALPHA1", "Security"}, {"PC-ALPHA2", "System"})
        Assert.NotNull(res.Mail)
    End Sub

    <Fact>
    Public Sub Computer_lists_both_computers_and_is_mailed()
        Dim r = New Report With {.PopulatedComputers = db.GetComputer(Nothing, False)}
        Dim res = Run(Sub() r.docToPDF_Computer(Admin))
        Shows(res.Pdf, {"PC-ALPHA1", "Maker1", "Model1", "x64", "8192", ManagementDate.EpochToDateTime(store.Day2).ToString},
                       {"PC-ALPHA2", "Maker2", "Model2", "x64", "8192", ManagementDate.EpochToDateTime(store.Day1).ToString})
        Assert.NotNull(res.Mail)
    End Sub

    ''' <summary>
    ''' Each licence entry counts only its own provisions: a valid one counts its quantity and cost,
    ''' an expired one without cost counts nothing, a not-counted one only its cost; owned is the
    ''' quantity times the multiplier (nothing installed matches the first two filters: none in use).
    ''' A processor-type entry counts the processors of each computer once; a system entry without
    ''' multiplier shows its computers in use.
    ''' </summary>
    <Fact>
    Public Sub RepSAM_counts_each_entry_from_its_own_licences_and_is_mailed()
        db.AddSAM("Name = 'office'", "1", "Office suite", "", "", "Device", "1", "", Text(143))
        db.AddSAM("Name = 'backup'", "1", "Backup agent", "", "", "User", "2", "", Text(143))
        Dim sams = db.GetSAM()
        db.AddReference(sams(0).Id, 5, Now.AddDays(-10), Now.AddDays(300), "C-1", "Vendor", "100", "0", "", "", False)
        db.AddReference(sams(0).Id, 3, Now.AddDays(-400), Now.AddDays(-35), "C-2", "Vendor", "0", "0", "", "", False)
        db.AddReference(sams(0).Id, 4, Now.AddDays(-10), Now.AddDays(300), "C-3", "Vendor", "30", "0", "", "", True)
        db.AddReference(sams(1).Id, 1, Now.AddDays(-10), Now.AddDays(300), "C-4", "Vendor", "50", "0", "", "", False)
        ' A filter holding hidden text 142 takes the system branch: both computers' systems match, each
        ' found by the computer name GetOs gives (no licence: 2 in use, 0 owned).
        db.AddSAM("NameOS <> '' AND '" & Text(142) & "' <> ''", "1", "Any system", "", "", "Device", "1", "", Text(143))
        ' openssl is installed on both computers (found through the table user): 2 in use, 1 owned.
        db.AddSAM("Name = 'openssl'", "1", "Open SSL", "", "", "Device", "1", "", Text(143))
        db.AddReference(db.GetSAM().Single(Function(x) x.Name = "Open SSL").Id, 1, Now.AddDays(-10), Now.AddDays(300), "C-5", "Vendor", "10", "0", "", "", False)
        ' The same system filter without multiplier: 2 in use, no licence.
        db.AddSAM("NameOS <> '' AND '" & Text(142) & "' <> ''", "1", "Unmultiplied OS", "", "", "Device", "", "", Text(143))
        ' Processors (hidden type 146) of the computers with openssl 1.0.1 (PC-ALPHA1: 2) and 1.0.2 (PC-ALPHA2: 1): 3 in use;
        ' one licence of 4 cores.
        db.AddProcessor(store.Ids(1), "CPU0", "Xeon", "", "x64", "", "", "", "", store.Day2)
        db.AddProcessor(store.Ids(1), "CPU1", "Xeon", "", "x64", "", "", "", "", store.Day2)
        db.AddProcessor(store.Ids(2), "CPU0", "Xeon", "", "x64", "", "", "", "", store.Day1)
        db.AddSAM("Name = 'openssl'", "1", "CPU licence", "", "", Text(146), "1", "4", Text(143))
        db.AddReference(db.GetSAM().Single(Function(x) x.Name = "CPU licence").Id, 1, Now.AddDays(-10), Now.AddDays(300), "C-6", "Vendor", "0", "0", "", "", False)
        Dim r = New Report With {.PopulatedSAM = db.GetSAM()}
        Dim res = Run(Sub() r.docToPDF_RepSAM(Admin))
        Shows(res.Pdf, {"Office suite", "Device", "130" & Text(151), "0" & Text(151), "0", "5", "5"},
                       {"Backup agent", "User", "50" & Text(151), "0" & Text(151), "0", "2", "2"},
                       {"Any system", "Device", "0" & Text(151), "0" & Text(151), "2", "0", "-2"},
                       {"Open SSL", "Device", "10" & Text(151), "0" & Text(151), "2", "1", "-1"},
                       {"Unmultiplied OS", "Device", "0" & Text(151), "0" & Text(151), "2", "0"},
                       {"CPU licence", Text(146), "0" & Text(151), "0" & Text(151), "3", "4", "1"})
        Assert.NotNull(res.Mail)
    End Sub

    ''' <summary>
    ''' The change report (software states from the version/licence settings) for new (0), removed (1)
    ''' and installed (2) software: one block per software, one row per computer with its last user,
    ''' maker, model, installed version and approval; the header shows both filter texts.
    ''' </summary>
    <Fact>
    Public Sub PrintReport_lists_new_removed_and_installed_software_per_computer_and_mails_it()
        Dim r = New Report With {.Reportsoftware = "curl", .ReportPCsoftware = "PC-ALPHA1"}
        Dim added = Run(Sub() r.docToPDF_PrintReport(Admin, "0"))
        Dim removed = Run(Sub() r.docToPDF_PrintReport(Admin, "1"))
        Dim installed = Run(Sub() r.docToPDF_PrintReport(Admin, "2"))
        For Each res In {added, removed, installed}
            Assert.Contains(Text(114) & "curl" & Text(113) & "PC-ALPHA1", res.Pdf)
            Assert.NotNull(res.Mail)
        Next
        Shows(added.Pdf, {"curl", "Debian", "2", "2", "0"}, {"PC-ALPHA1", "user1", "Maker1", "Model1", "1.0.1", Text(106)}, {"PC-ALPHA2", "user2", "Maker2", "Model2", Text(105)}, {"openssl", "Debian"})
        Assert.DoesNotMatch(Row("zlib1g"), added.Pdf)
        Shows(removed.Pdf, {"zlib1g", "Debian", "0", "0", "2"}, {"PC-ALPHA1", "user1", "Maker1", "Model1", "1.0.1", Text(105)})
        Assert.DoesNotMatch(Row("curl"), removed.Pdf)
        Assert.DoesNotMatch(Row("openssl"), removed.Pdf)
        Shows(installed.Pdf, {"curl", "Debian"}, {"openssl", "Debian"})
        Assert.DoesNotMatch(Row("zlib1g"), installed.Pdf)
        ' One block per software name, whatever its versions (openssl 1.0.1 and 1.0.2) or longer names holding it (libcurl4).
        For Each res In {added, installed}
            Assert.Single(System.Text.RegularExpressions.Regex.Matches(res.Pdf, Row("openssl", "Debian")))
            Assert.Single(System.Text.RegularExpressions.Regex.Matches(res.Pdf, Row("curl", "Debian")))
        Next
        ' The progress entry is made once and ends at 100 (the run checked it in TabVar, not in Computer).
        Assert.Equal("100", db.GetTabVar(Text(47), Text(62), Nothing, Nothing, "").Single().Value)
    End Sub

    ''' <summary>
    ''' With the one-run software filter of the settings (longer than five characters) only curl is
    ''' looked at; nothing removed: the report is saved without computer rows and not mailed, and the
    ''' filter is gone afterwards.
    ''' </summary>
    <Fact>
    Public Sub PrintReport_with_nothing_to_show_is_saved_but_not_mailed()
        db.AddTabVar(Text(47), Text(53), "Name = 'curl'")
        Dim r = New Report
        Dim res = Run(Sub() r.docToPDF_PrintReport(Admin, "1"))
        Assert.Null(res.Mail)
        Assert.DoesNotMatch(Row("zlib1g"), res.Pdf)
        Assert.DoesNotMatch(Row("PC-ALPHA1"), res.Pdf)
        Assert.Empty(db.GetTabVar(Text(47), Text(53), Nothing, Nothing, ""))
    End Sub

    <Fact>
    Public Sub Send_Mail_sends_the_test_mail_without_a_missing_file_and_nothing_to_the_sentinel()
        Dim before = Mails()
        Dim r = New Report
        r.Send_Mail(Admin, Path.Combine(store.Dir, "none.pdf"), Text(29))
        Dim mail = MailSince(before).Single()
        Assert.Empty(mail.Attachments)
        Assert.Equal(Text(31), mail.TextBody.TrimEnd())
        Assert.Equal(Text(29) & Text(28), mail.Subject)
        before = Mails()
        r.Send_Mail(Text(27), Path.Combine(store.Dir, "none.pdf"), Text(29))
        Assert.Empty(MailSince(before))
    End Sub
End Class
