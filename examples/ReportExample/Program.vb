Imports System.IO
Imports CommonLibrary
Imports CommonLibrary.ITAssetTool.DataType

''' <summary>
''' Fills a store with two computers and their software, then runs the software report, which
''' saves a PDF in the Reports folder beside this program and mails it through the SMTP server of
''' the config (here 127.0.0.1:18025, as stubs/smtp/start.sh starts it).
'''   mono ReportExample.exe [store folder] [recipient]
''' </summary>
Module Program
    Sub Main(args As String())
        Dim folder = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "report-example"))
        Dim recipient = If(args.Length > 1, args(1), "admin@example.test")
        Directory.CreateDirectory(folder)
        Directory.CreateDirectory(AppDomain.CurrentDomain.BaseDirectory & "Reports")
        Database.TEST_SetDatabaseDirectory(folder)
        Dim db = Database.GetInstance(False, Nothing)
        db.SetConfig("", "30", "", "127.0.0.1", "18025", "", "", "7", "False", "reports@example.test", "False", "", "", "", "", "", "False", "example.test", "", "", "5", "", "")

        Dim day = ManagementDate.DateTimeToEpoch(Now)
        For n = 1 To 2
            Dim pc = New Computer("PC-" & n, "", "example.test", "Maker", "Model", "8192", "SER-" & n, "1", "", "", "x64", "", "", "", day, 0, "", "", 0, 0, "", "", "", "", TimeSpan.Zero)
            db.AddComputer(pc, New List(Of Antivirus), day, Nothing)
            Dim id As Long = db.Get_Last_Id_ComputerName(pc.ComputerName)
            Dim software = New List(Of Software) From {New Software("openssl", "3.0." & n, "Debian", "", True), New Software("curl", "7.88." & n, "Debian", "", True)}
            db.AddSoftwareAndProcessIfNotExists(day, id, software, New List(Of IATProcess))
            db.AddSoftwareIfNotExists(id, day, software, False, False)
        Next

        Dim report = New ReportEngine.Report With {.PopulatedSoftwares = db.GetSoftware(Nothing, Nothing, Nothing, False)}
        report.docToPDF_Software(recipient)
        For Each pdf In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory & "Reports", "*.pdf")
            Console.WriteLine(pdf)
        Next
    End Sub
End Module
