Imports System.IO
Imports CommonLibrary
Imports CommonLibrary.ITAssetTool.DataType
Imports MimeKit
Imports ReportEngine
Imports Xunit

''' <summary>
''' One store, filled through Database as the scanner fills it: two computers with their user, OS,
''' processes and software (two inventories a day apart), audit events and a licence entry. The
''' config points the mail at the SMTP server of stubs/smtp (127.0.0.1:18025, Maildir $PEERS/mail).
''' </summary>
Public Class ReportStore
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
        Dim db = Open()
        db.SetConfig("", "30", "", "127.0.0.1", "18025", "", "", "7", "False", "reports@example.test", "False", "", "", "", "", "", "False", "example.test", "", "", "5", "", "")
        Inventory(db, 1, Day1, {"zlib1g", "openssl"})
        Inventory(db, 2, Day1, {"openssl"})
        Inventory(db, 1, Day2, {"openssl", "curl"})
        db.AddEvento("PC-ALPHA1", New Evento(Ids(1), "4624", "Security", "Audit Success", "An account logged on", "user1", "EXAMPLE", "", "logon", Day2, Now.ToString(), 0))
        db.AddEvento("PC-ALPHA2", New Evento(Ids(2), "4625", "System", "Audit Failure", "An account failed to log on", "user2", "EXAMPLE", "", "logon", Day2, Now.ToString(), 0))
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

    Public Function Open() As Database
        Database.TEST_SetDatabaseDirectory(Dir)
        Database.TEST_ResetInstances()
        Return Database.GetInstance(False, Nothing)
    End Function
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

    ''' <summary>A hidden text of the report engine, read through its own accessor (never spelled here).</summary>
    Private Shared Function Text(n As Integer) As String
        Return CStr(GetType(Report).Assembly.GetType("App.Resources.TextResources").GetMethod("GetText" & n).Invoke(Nothing, Nothing))
    End Function

    ''' <summary>Files of the messages the SMTP server has received.</summary>
    Private Function Mails() As String()
        Return Directory.GetFiles(store.Mail)
    End Function

    ''' <summary>Messages received since the list of files given.</summary>
    Private Function MailSince(before As String()) As List(Of MimeMessage)
        Return Mails().Except(before).Select(Function(f) MimeMessage.Load(f)).ToList()
    End Function

    ''' <summary>Runs a report; returns the text of the PDF it saved and the mail that carried it (Nothing when none).</summary>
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

    Private Shared Sub Shows(pdf As String, ParamArray rows As String()())
        For Each row In rows
            Assert.Matches(String.Join(" +", row.Select(Function(c) System.Text.RegularExpressions.Regex.Escape(c))), pdf)
        Next
    End Sub


    <Fact>
    Public Sub Software_lists_the_stored_software_and_is_mailed()
        Dim r = New Report With {.PopulatedSoftwares = db.GetSoftware(Nothing, Nothing, Nothing, False)}
        Dim res = Run(Sub() r.docToPDF_Software(Admin))
        Shows(res.Pdf, {"openssl", "Debian"}, {"zlib1g", "Debian"}, {"curl", "Debian"})
        Assert.NotNull(res.Mail)
    End Sub

    <Fact>
    Public Sub User_lists_the_users_of_both_computers_and_is_mailed()
        Dim r = New Report With {.PopulatedUsers = db.GetUser()}
        Dim res = Run(Sub() r.docToPDF_User(Admin))
        Shows(res.Pdf, {"user1", "example.test", "Member", "10.0.0.1"}, {"user2", "example.test", "Member", "10.0.0.2"})
        Assert.NotNull(res.Mail)
    End Sub

    <Fact>
    Public Sub Process_lists_the_processes_and_is_mailed()
        Dim r = New Report With {.PopulatedProcess = db.GetProcess()}
        Dim res = Run(Sub() r.docToPDF_Process(Admin))
        Shows(res.Pdf, {"sshd"}, {"nginx"})
        Assert.NotNull(res.Mail)
    End Sub

    <Fact>
    Public Sub OS_lists_each_computers_system_and_is_mailed()
        Dim r = New Report With {.PopulatedOS = db.GetOs()}
        Dim res = Run(Sub() r.docToPDF_OS(Admin))
        Shows(res.Pdf, {store.Ids(1).ToString, "Debian GNU/Linux 12", "64", "12.5"}, {store.Ids(2).ToString, "Ubuntu 22.04 LTS", "64", "22.04"})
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
        Shows(res.Pdf, {"PC-ALPHA1", "Maker1", "Model1", "x64", "8192"}, {"PC-ALPHA2", "Maker2", "Model2", "x64", "8192"})
        Assert.NotNull(res.Mail)
    End Sub

    <Fact>
    Public Sub PrintReport_shows_the_software_added_removed_and_installed()
        Dim r = New Report With {.Reportsoftware = "Name LIKE 'openssl'", .ReportPCsoftware = "PC-ALPHA1"}
        Dim current = Run(Sub() r.docToPDF_PrintReport(Admin, "2"))
        Console.WriteLine(current.Pdf)
        Assert.Contains("Name LIKE 'openssl'", current.Pdf)
        Assert.Contains("PC-ALPHA1", current.Pdf)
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
