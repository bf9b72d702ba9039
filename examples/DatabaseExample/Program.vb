' Makes the folder given as the only argument, sets it as the store's directory before GetInstance
' is first called, then writes two computers, each with one operating system and one share, and
' prints what it reads back. Each pass runs AddComputer first, because AddOS and AddShare need the
' id that is looked up by name after that insert. Every insert gets the same epoch scan time.
Imports CommonLibrary
Imports CommonLibrary.ITAssetTool.DataType

' README example: opens (or creates) the store in the folder given on the command line, stores two
' computers with their operating system and a shared folder, then reads them back and prints them.
'   mono examples/DatabaseExample/bin/Debug/DatabaseExample.exe /tmp/asset-store
Module Program

    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("usage: DatabaseExample.exe <folder of the store>")
            ' Any argument count other than one exits with code 2, and a full run exits with 0.
            Return 2
        End If
        Dim folder = IO.Path.GetFullPath(args(0))
        IO.Directory.CreateDirectory(folder)
        Database.TEST_SetDatabaseDirectory(folder)
        Dim db = Database.GetInstance(False, Nothing)
        Console.WriteLine("store: " & IO.Path.Combine(folder, db.DatabaseFilename))

        Dim scan = ManagementDate.DateTimeToEpoch(Now)
        For Each pc In {
            ({"PC-OFFICE-01", "Dell Inc.", "OptiPlex 7090", "SN-1001", "Microsoft Windows 11 Pro", "10.0.22631", "Docs", "C:\Docs"}),
            ({"PC-LAB-02", "LENOVO", "ThinkCentre M70q", "SN-1002", "Debian GNU/Linux 12", "12.5", "Lab", "/srv/lab"})}
            ' Each row holds eight strings in this order: name, manufacturer, model, serial, OS
            ' name, OS version, share name and share path; the indexes 0 to 7 rely on that order.
            Dim computer As New Computer(pc(0), "", "CORP", pc(1), pc(2), "16384", pc(3), True, "On", "Defender", "x64-based PC",
                                         "1.0.7", "", "1920x1080", scan, 0, "24", "No", 0, 0, "2024-01-15", pc(1), 0, False,
                                         TimeSpan.FromHours(5))
            db.AddComputer(computer, New List(Of Antivirus), scan, Nothing)
            Dim id = db.Get_Last_Id_ComputerName(pc(0))
            db.AddOS(id, New IATOperatingSystem(id, pc(4), pc(5), "", "64", "", scan, 0), scan)
            db.AddShare(id, pc(6), "shared folder", pc(7), scan)
        Next

        Dim systems = db.GetOs()
        For Each computer In db.GetComputer()
            Console.WriteLine("computer {0}: {1} {2}, serial {3}", computer.Id, computer.Manufacturer, computer.Model, computer.Serial)
            ' Operating systems are matched by comparing Id_Computer to the computer name, and the
            ' list is fetched once before the loop.
            For Each os In systems.Where(Function(o) o.Id_Computer = computer.ComputerName)
                Console.WriteLine("  os: {0} {1}", os.NameOS, os.VersionOS)
            Next
        Next
        Console.WriteLine("shares stored: {0}", db.GetShare().Length)
        Return 0
    End Function

End Module
