' Each test runs against its own empty store: the constructor points Database at a new temporary
' folder, drops cached instances and takes a fresh one, and Dispose drops them again and deletes
' the folder. Tests mostly add rows through Database's own Add methods, using Pc and AddPc for
' computers and the fixed scan date D, then read them back through the matching Get methods, often
' joined into one string per row so that one comparison checks both values and order. Count checks
' stored rows directly with an SQL condition, and a few tests write rows with raw SQL through
' QueryReaderStart.
Imports CommonLibrary
Imports CommonLibrary.ITAssetTool.DataType
Imports Xunit

''' <summary>Inventory jobs of Database (computers and what a scan finds on them, SNMP devices, alerts,
''' syslog, security events), each on a fresh SQLite store that Database creates itself.</summary>
Public Class DatabaseInventoryTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test gets its own folder and with
    ''' it its own database file.
    ''' </summary>
    Private ReadOnly dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "inventory_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly db As Database
    ''' <summary>
    ''' Later scans are D plus seconds, so D + 60 reads back one minute after D.
    ''' </summary>
    Private Const D As Integer = 1700000000 ' scan date (epoch)

    ''' <summary>
    ''' The folder is set and cached instances are dropped before GetInstance, so the instance
    ''' returned is built on this test's empty folder instead of being reused from an earlier test.
    ''' </summary>
    Public Sub New()
        IO.Directory.CreateDirectory(dir)
        Database.TEST_SetDatabaseDirectory(dir)
        Database.TEST_ResetInstances()
        db = Database.GetInstance(False, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Database.TEST_ResetInstances()
        ' Only IOException is swallowed, so a folder still held open does not fail a test that
        ' passed; the next test uses a different folder anyway.
        Try
            IO.Directory.Delete(dir, True)
        Catch ex As IO.IOException
        End Try
    End Sub

    ''' <summary>
    ''' Computers differ only in name, serial and purchase date; the other arguments are the
    ''' constants that the first test reads back through GetComputer.
    ''' </summary>
    Private Shared Function Pc(name As String, serial As String, Optional purchase As Integer = 0) As Computer
        Return New Computer(name, "", "CORP", "Dell", "OptiPlex", "8192", serial, "1", "On", "", "x64", "1.2", "Office", "1920x1080",
                            0, purchase, "24", "False", 0, 0, "2020-01-01", "Dell Inc.", "", False, TimeSpan.FromHours(5))
    End Function

    ''' <summary>
    ''' The serial defaults to the name plus -SN, so computers added by name alone never collide on
    ''' serial; passing an empty serial leaves them to be matched by name. The id returned is looked
    ''' up by name after the add.
    ''' </summary>
    Private Function AddPc(name As String, Optional serial As String = Nothing, Optional datePc As Integer = D) As Long
        db.AddComputer(Pc(name, If(serial, name & "-SN")), New List(Of Antivirus), datePc, Nothing)
        Return db.Get_Last_Id_ComputerName(name)
    End Function

    ''' <summary>
    ''' The condition is passed to GetCount as SQL; Nothing counts every row of the table, as the
    ''' SetStatusPC test relies on.
    ''' </summary>
    Private Function Count(table As String, where As String) As Long
        Return db.GetCount(table, where)
    End Function

#Region "Computers"
    <Fact>
    Public Sub Computers_AreFoundByGetComputer_AndUpdatedBySerial()
        Assert.True(db.AddComputer(Pc("PC1", "S1"), New List(Of Antivirus), D, Nothing))
        ' The IATUser's name bob is what the Computer_User check below finds, and only on PC2.
        Assert.True(db.AddComputer(Pc("PC2", "S2"), New List(Of Antivirus), D, New IATUser(0, "bob", "CORP", "", "10.0.0.9", "", True)))
        Dim all = db.GetComputer(Nothing, True)
        Assert.Equal({"PC1", "PC2"}, all.Select(Function(c) CStr(c.ComputerName)))
        Dim id2 = db.Get_Last_Id_ComputerName("PC2")
        Assert.Equal("S2", db.GetComputer("Id = " & id2, True).Single().Serial)
        Assert.Equal(1, Count("Computer", "Computer_User = 'bob' AND Manufacturer = 'Dell'"))

        db.AddComputer(Pc("PC1-RENAMED", "S1"), New List(Of Antivirus), D + 60, Nothing) ' same serial: the row is updated
        all = db.GetComputer(Nothing, True)
        ' The updated row keeps its place ahead of PC2 and the table still holds two rows.
        Assert.Equal({"PC1-RENAMED", "PC2"}, all.Select(Function(c) CStr(c.ComputerName)))
        ' what AddComputer wrote (updated row, inserted row): domain, enable, firewall, BIOS version, resolution, BIOS date and maker
        Assert.All(all, Sub(c) Assert.Equal("CORP|1|On|1.2|1920x1080|2020-01-01|Dell Inc.",
                                            String.Join("|", c.Domain, c.Enable, c.WinFirewall, c.BIOSVersion, c.Resolution, c.BIOSDate, c.BIOSManufacturer)))
        Assert.Equal(1, Count("Computer", "SerialNumber = 'S1' AND DatePc = " & (D + 60)))
    End Sub

    <Fact>
    Public Sub AddComputer_Update_SetsConditionsFromStoredPurchaseDateAndWarrantyYears()
        Dim id = AddPc("PC1", "S1")
        db.AddComputer(Pc("PC1", "S1"), New List(Of Antivirus), D + 1, Nothing)
        Assert.Equal(1, Count("Computer", "Conditions = 'N/A'")) ' no purchase date
        ' Now is used, so the purchase is 100 days old whenever the test runs, inside the one-year
        ' window that gives ITAssetTool.
        Dim bought = ManagementDate.DateTimeToEpoch(Now.AddDays(-100))
        db.UpdatePurchaseDate(bought, id)
        db.AddComputer(Pc("PC1", "S1", -1), New List(Of Antivirus), D + 2, Nothing) ' the stored date wins over the scan's
        Assert.Equal(1, Count("Computer", "Conditions = 'ITAssetTool' AND PurchaseDate = " & bought)) ' within 1 year
        db.AddTabVar("PRODUCT_LIFECYCLE", CStr(id), "0") ' warranty years of this computer
        ' With 0 warranty years, a purchase 100 days old is already past warranty, so the same
        ' rescan now gives Warranty expired.
        db.AddComputer(Pc("PC1", "S1", -1), New List(Of Antivirus), D + 3, Nothing)
        Assert.Equal(1, Count("Computer", "Conditions = 'Warranty expired'"))
    End Sub

    <Fact>
    Public Sub AddComputer_WithoutSerial_IsMatchedByName()
        ' Both computers have an empty serial, so each can only be told apart by name.
        AddPc("PCY", "")
        AddPc("PCX", "")
        ' The second PCX scan finds its row by name and updates DatePc to D + 5 instead of adding
        ' a row.
        AddPc("PCX", "", D + 5)
        Assert.Equal(1, Count("Computer", "ComputerName = 'PCX'"))
        Assert.Equal(1, Count("Computer", "ComputerName = 'PCX' AND DatePc = " & (D + 5)))
        Assert.Equal(1, Count("Computer", "ComputerName = 'PCY' AND DatePc = " & D)) ' the other computer without serial is left as it was
    End Sub

    <Fact>
    Public Sub GetComputer_LeavesOutARowItCannotRead()
        AddPc("PC1")
        AddPc("PC2")
        ' Raw SQL gives PC2 a pass value and a NULL Manufacturer, a row GetComputer cannot read;
        ' it must skip that row and still return PC1. The reader is disposed at once, as only the
        ' UPDATE's effect is wanted.
        db.QueryReaderStart("UPDATE Computer SET pass = 'x', Manufacturer = NULL WHERE ComputerName = 'PC2'").Dispose()
        Assert.Equal({"PC1"}, db.GetComputer(Nothing, True).Select(Function(c) CStr(c.ComputerName)))
    End Sub

    <Fact>
    Public Sub AddComputer_Antivirus_SkipsMalwarebytes_PrefersEnabled_ElseTakesTheLast()
        ' Traced from the checks below: PC1 keeps Sophos, whose third argument is False, over
        ' Defender with True, and Malwarebytes is not chosen; PC2, with both False, keeps the
        ' last, Kaspersky; PC3 keeps its only entry.
        db.AddComputer(Pc("PC1", "S1"), New List(Of Antivirus) From {
            New Antivirus("Malwarebytes", "", True, "y"), New Antivirus("Defender", "", True, "y"), New Antivirus("Sophos", "", False, "n")}, D, Nothing)
        db.AddComputer(Pc("PC2", "S2"), New List(Of Antivirus) From {
            New Antivirus("Defender", "", False, "n"), New Antivirus("Kaspersky", "", False, "n")}, D, Nothing)
        db.AddComputer(Pc("PC3", "S3"), New List(Of Antivirus) From {New Antivirus("Avast", "", False, "n")}, D, Nothing)
        Assert.Equal(1, Count("Computer", "SerialNumber = 'S1' AND Av = 'Sophos'"))
        Assert.Equal(1, Count("Computer", "SerialNumber = 'S2' AND Av = 'Kaspersky'"))
        ' GetAntivirusList gives the distinct stored Av values in alphabetical order, so Defender
        ' and Malwarebytes, stored on no computer, are absent.
        Assert.Equal({"Avast", "Kaspersky", "Sophos"}, CType(db.GetAntivirusList(), List(Of String)))
    End Sub

    <Fact>
    Public Sub ComputerWithQuoteInNameAndSerial_ScanDatesApprovalAndAlertRowAreFound()
        ' The apostrophes in name and serial check that each method below quotes its values, since
        ' a bare quote would break the SQL.
        Dim id = AddPc("Bob's PC", "SN'01")
        db.AddSoftwareAndProcessIfNotExists(D, id, New List(Of Software), New List(Of IATProcess) From {New IATProcess(id, "bash", 100, D)})
        Assert.Equal({CStr(D)}, CType(db.GetDateProcess("Bob's PC"), List(Of String)))
        ' UpdateNotApproved is keyed by serial; after it the computer no longer counts as
        ' completely approved.
        db.UpdateNotApproved("SN'01", 2)
        Assert.False(db.GetIfCompletlyApproved(db.GetComputer("Id = " & id, True).Single()))
        ' The alert row is stored under the computer's name but removed by its id, as in the
        ' RemoveAlertAudit test.
        db.AddTabVar("ALERT", "Bob's PC", "cpu")
        Assert.True(db.RemoveAlertAudit("ALERT", CStr(id), "cpu"))
        Assert.Equal(0, Count("TabVar", "Value = 'cpu'"))
    End Sub

    <Fact>
    Public Sub SetStatusPC_DisablesOneComputer()
        Dim id = AddPc("PC1")
        AddPc("PC2")
        ' Only the row with this id must show Enable 0, and the table must keep both rows.
        Assert.True(db.SetStatusPC(CInt(id), "0"))
        Assert.Equal(1, Count("Computer", "Enable = '0' AND Id = " & id))
        Assert.Equal(2, Count("Computer", Nothing))
    End Sub
#End Region

#Region "Inventory of a computer"
    <Fact>
    Public Sub OperatingSystem_OneRowPerComputer_UpdatedOnRescan()
        Dim id1 = AddPc("PC1"), id2 = AddPc("PC2")
        ' PC2's OS is added first, yet GetOs lists PC1's first and fills Id_Computer with the
        ' computer's name.
        Assert.True(db.AddOS(id2, New IATOperatingSystem(id2, "Ubuntu", "22.04", "", "64", "/", D, -1), D))
        Assert.True(db.AddOS(id1, New IATOperatingSystem(id1, "Debian", "12", "", "64", "/", D, -1), D))
        ' A second AddOS for PC1 at D + 5 replaces Debian 12 with 13 instead of adding a row.
        Assert.True(db.AddOS(id1, New IATOperatingSystem(id1, "Debian", "13", "", "64", "/", D, -1), D + 5))
        Dim oss = db.GetOs()
        Assert.Equal({"Debian 13 PC1", "Ubuntu 22.04 PC2"}, oss.Select(Function(o) o.NameOS & " " & o.VersionOS & " " & o.Id_Computer))
        Assert.Equal("Ubuntu", db.GetOs("Id_Computer = " & id2).Single().NameOS)
    End Sub

    <Fact>
    Public Sub Shares_RescanUpdatesTheShareOfTheSameName()
        Dim id = AddPc("PC1")
        Assert.True(db.AddShare(id, "C$", "admin", "C:\", D))
        Assert.True(db.AddShare(id, "D$", "data", "D:\", D))
        ' Same computer and share name C$: the description is updated in place, so two rows
        ' remain.
        Assert.True(db.AddShare(id, "C$", "admin share", "C:\", D + 10))
        Assert.Equal(2, db.GetShare().Length)
        Assert.Single(db.GetShare("Name = 'C$' AND Description = 'admin share'"))
        Assert.Equal({"PC1"}, CType(db.GetComputerShare(), List(Of String)))
        ' GetDateShare gives the dates as text, D then D + 10.
        Assert.Equal({CStr(D), CStr(D + 10)}, CType(db.GetDateShare("PC1"), List(Of String)))
    End Sub

    <Fact>
    Public Sub Printers_AreFoundByGetPrinter()
        Dim id1 = AddPc("PC1"), id2 = AddPc("PC2")
        Assert.True(db.AddPrinter(id1, "HP1", "laser", "floor 1", "OK", "USB001", "False", "hp1", "1.0", True, D))
        Assert.True(db.AddPrinter(id2, "HP2", "inkjet", "floor 2", "OK", "USB001", "False", "hp2", "1.0", False, D))
        Assert.Equal(2, db.GetPrinter().Length)
        Assert.Single(db.GetPrinter("Name = 'HP2' AND Location = 'floor 2'"))
        ' Only computers that have a printer are listed, by name.
        Assert.Equal({"PC1", "PC2"}, CType(db.GetComputerPrinter(), List(Of String)))
    End Sub

    <Fact>
    Public Sub Video_IsFoundByGetVideo_NegativeRamStoredAsZero()
        Dim id1 = AddPc("PC1"), id2 = AddPc("PC2")
        Assert.True(db.AddVideo(id1, "GeForce", 4096, "531.0", "2023-01-01", D))
        ' A RAM of -1 is stored as 0, as the Intel UHD line below shows.
        Assert.True(db.AddVideo(id2, "Intel UHD", -1, "27.0", "2022-05-05", D))
        Dim v = db.GetVideo()
        Assert.Equal({"GeForce 4096 531.0 2023-01-01", "Intel UHD 0 27.0 2022-05-05"}, v.Select(Function(x) x.Name & " " & x.Ram & " " & x.DriverVersion & " " & x.DriverDate))
        Assert.Single(db.GetVideo("Id_Computer = " & id2))
    End Sub

    <Fact>
    Public Sub Network_IsFoundByGetNetwork_AndMapsAddressesToComputers()
        Dim id1 = AddPc("PC1"), id2 = AddPc("PC2")
        Assert.True(db.AddNetwork(id1, "eth0", "True", "False", "10.0.0.1", "255.0.0.0", "10.0.0.254", "10.0.0.53", "aa:bb:cc:00:00:01", D))
        Assert.True(db.AddNetwork(id2, "eth0", "True", "False", "10.0.0.2", "255.0.0.0", "10.0.0.254", "10.0.0.53", "aa:bb:cc:00:00:02", D))
        Dim n = db.GetNetwork("Id_Computer = " & id2).Single()
        Assert.Equal("10.0.0.2 255.0.0.0 10.0.0.254 10.0.0.53 aa:bb:cc:00:00:02", n.IPAddress & " " & n.IPSubnet & " " & n.DefaultIPGateway & " " & n.DNS & " " & n.MACAddress)
        Assert.Equal(2, db.GetNetwork().Length)
        ' Both lookups take an SQL condition on network rows and give the owning computer's name;
        ' with no match the result is an empty string.
        Assert.Equal("PC2", db.GetComputerIP("IPAddress = '10.0.0.2'"))
        Assert.Equal("PC2", db.GetHostnameFromIP("IPAddress = '10.0.0.2'"))
        Assert.Equal("", db.GetComputerIP("IPAddress = '10.9.9.9'"))
        ' PC1 has one address, so that address is what comes back.
        Assert.Equal("10.0.0.1", db.GetIPFromIDCOmputer("Id_Computer = " & id1))
    End Sub

    <Fact>
    Public Sub Disks_AreFoundByGetDisk()
        Dim id = AddPc("PC1")
        ' Size and free space are Decimal literals (the D suffix) and read back as 500 and 120.5.
        Assert.True(db.AddDisk(id, "C:", 500D, 120.5D, D))
        Assert.True(db.AddDisk(id, "D:", 1000D, 900D, D))
        Assert.Equal({"C: 500 120.5", "D: 1000 900"}, db.GetDisk().Select(Function(x) x.Label & " " & x.Size & " " & x.Free))
        Assert.Single(db.GetDisk("Label = 'D:'"))
    End Sub

    <Fact>
    Public Sub PhysicalDisks_TypeIsWorkedOutFromMediaType()
        Dim id = AddPc("PC1")
        Assert.True(db.AddPhysicalDisk(id, "0", "Samsung 860", "4", "SN1", "FW1", "500", D))
        Assert.True(db.AddPhysicalDisk(id, "1", "WD Blue", "3", "SN2", "FW2", "1000", D))
        ' These three calls are not asserted; they only add the rows checked below.
        db.AddPhysicalDisk(id, "2", "Kingston", "ssd", "SN3", "FW3", "240", D)
        db.AddPhysicalDisk(id, "3", "Optane", "5", "SN4", "FW4", "32", D)
        db.AddPhysicalDisk(id, "4", "Generic", "Unspecified", "SN5", "FW5", "8", D)
        ' the type worked out is the disk's MediaType; the stored friendly name is kept
        Dim disks = db.GetPhysicalDisk()
        ' A MediaType of Unspecified gives an empty type, hence the two spaces between Generic and
        ' 8 in SN5's line.
        Assert.Equal({"SN1 Samsung 860 SSD 500", "SN2 WD Blue HDD 1000", "SN3 Kingston SSD 240", "SN4 Optane SCM 32", "SN5 Generic  8"}, disks.Select(Function(x) x.SerialNumber & " " & x.FriendlyName & " " & x.MediaType & " " & x.Size))
        Assert.Equal("FW2", db.GetPhysicalDisk("SerialNumber = 'SN2'").Single().FirmwareVersion)
    End Sub

    <Fact>
    Public Sub Processors_AreFoundAndCounted()
        Dim id1 = AddPc("PC1"), id2 = AddPc("PC2")
        Assert.True(db.AddProcessor(id1, "CPU0", "Intel(R) Core i7", "3", "9", "OK", "2000", "4000", "256", D))
        Assert.True(db.AddProcessor(id2, "CPU0", "AMD Ryzen 5", "3", "9", "OK", "3600", "4200", "512", D))
        Dim p = db.GetProcessor("Id_Computer = " & id1).Single()
        ' The (R) mark in the name passed is dropped, so the name reads back as Intel Core i7.
        Assert.Equal("CPU0 Intel Core i7 2000 4000 256", p.Id_Processor & " " & p.Name & " " & p.CurrentClockSpeed & " " & p.MaxClockSpeed & " " & p.L2CacheSize)
        Assert.Equal(2, db.GetProcessor().Length)
        ' GetCountCPU counts processor rows: both without a condition, PC2's single one with it.
        Assert.Equal(2, db.GetCountCPU())
        Assert.Equal(1, db.GetCountCPU("Id_Computer = " & id2))
    End Sub

    <Fact>
    Public Sub Startup_IsFoundByGetStartup_AndListsComputersAndDates()
        Dim id1 = AddPc("PC1"), id2 = AddPc("PC2")
        Assert.True(db.AddStartup(id1, "agent", "Agent", "agent", "a.exe", "HKLM\Run", "bob", D))
        Assert.True(db.AddStartup(id2, "tray", "Tray", "tray", "b.exe", "HKCU\Run", "eve", D + 1))
        Assert.Equal(2, db.GetStartup().Length)
        ' Rows come back in insertion order, PC1's entry before PC2's.
        Assert.Equal({"a.exe|HKLM\Run|bob", "b.exe|HKCU\Run|eve"}, db.GetStartup().Select(Function(s) s.Command & "|" & s.Location & "|" & s.User))
        Assert.Single(db.GetStartup("Command = 'b.exe' AND User = 'eve'"))
        Assert.Equal({"PC1", "PC2"}, CType(db.GetComputerStartup(), List(Of String)))
        ' Only PC2's scan date, D + 1, is listed for PC2.
        Assert.Equal({CStr(D + 1)}, CType(db.GetDateStartup("PC2"), List(Of String)))
    End Sub

    <Fact>
    Public Sub Services_AreFoundByGetService()
        Dim id = AddPc("PC1")
        ' AddServices takes the computer id as Integer and the whole list with one scan date.
        db.AddServices(CInt(id), New List(Of Service) From {
            New Service(id, "ssh", "OpenBSD Secure Shell", "Auto", "True", "sshd", D),
            New Service(id, "cron", "Regular background jobs", "Auto", "False", "cron", D)}, D)
        Assert.Equal({"ssh OpenBSD Secure Shell Auto True sshd", "cron Regular background jobs Auto False cron"},
                     db.GetService().Select(Function(s) s.Name & " " & s.Description & " " & s.StartMode & " " & s.Started & " " & s.Caption))
        Assert.Single(db.GetService("Name = 'cron'"))
        ' GetServiceDetection's order is not asserted, so the names are sorted before comparing.
        Assert.Equal({"cron", "ssh"}, db.GetServiceDetection().Select(Function(s) CStr(s.Name)).OrderBy(Function(s) s))
        Assert.Equal({CStr(D)}, CType(db.GetDateService("PC1"), List(Of String)))
    End Sub

    <Fact>
    Public Sub Processes_ListComputersAndScanDates()
        Dim id = AddPc("PC1")
        AddPc("PC2")
        ' PC2 gets no processes, so GetComputerProcess lists only PC1; both processes share D, so
        ' one date comes back.
        db.AddSoftwareAndProcessIfNotExists(D, id, New List(Of Software), New List(Of IATProcess) From {
            New IATProcess(id, "bash", 100, D), New IATProcess(id, "sshd", 200, D)})
        Assert.Equal({"PC1"}, CType(db.GetComputerProcess(), List(Of String)))
        Assert.Equal({CStr(D)}, CType(db.GetDateProcess("PC1"), List(Of String)))
    End Sub

    <Fact>
    Public Sub ProcessCharts_CountAProcessPerScanDate()
        ' Rows are written by raw SQL with no computer behind them: bash at D and D + 60, sshd at
        ' D.
        db.QueryReaderStart($"INSERT INTO Process (Id_Computer, Name, DatePc) VALUES (1, 'bash', {D}), (1, 'sshd', {D}), (1, 'bash', {D + 60})").Dispose()
        Dim t = ManagementDate.EpochToDateTime(D)
        ' Each row is a scan time and a count, here bash once at D and once a minute later; the
        ' expected side builds its text with the same Date-to-string conversion as the result.
        Assert.Equal({t & "|1", t.AddMinutes(1) & "|1"}, CType(db.GetDataChart_Process("bash"), List(Of Object())).Select(Function(r) r(0) & "|" & r(1)))
        ' GetDataChart takes a kind and a name joined by a comma and gives key-value pairs, here
        ' one sshd at D.
        Assert.Equal({t & "|1"}, db.GetDataChart("Processus,sshd").Select(Function(p) p.Key & "|" & p.Value))
    End Sub

    <Fact>
    Public Sub Displays_ManufacturerCodeIsNamed_LastDisplayIsTheLatestScan()
        Dim id = AddPc("PC1")
        ' The code DEL is stored as Dell, while the unknown code XYZ is stored as given.
        Assert.True(db.AddDisplay(id, "Old", "DEL", "SER1", "1280x1024", "19", D))
        Assert.True(db.AddDisplay(id, "Left", "XYZ", "SER2", "1920x1080", "24", D + 100))
        Assert.True(db.AddDisplay(id, "Right", "DEL", "SER3", "1920x1080", "24", D + 100))
        Assert.Equal(2, Count("Display", "Manufacturer = 'Dell'"))
        Assert.Equal(1, Count("Display", "Manufacturer = 'XYZ'"))
        Assert.Equal({"Old", "Left", "Right"}, db.GetDisplay().Select(Function(x) CStr(x.Name)))
        Assert.Equal(3, db.GetDisplayList().Length)
        ' Only displays from the computer's latest scan, D + 100, are returned, so Old from D is
        ' dropped.
        Assert.Equal({"Left", "Right"}, db.GetLastDisplay(CInt(id)).Select(Function(x) CStr(x.Name)))
    End Sub

    <Fact>
    Public Sub Connected_AddUpdateRemove_PurgeOnlyWhileTheScannerRuns()
        Assert.True(db.AddConnected(Pc("PC1", "S1"), D))
        Assert.True(db.AddConnected(Pc("PC2", "S2"), D))
        Assert.True(db.AddConnected(Pc("PC2", "S2"), D + 5)) ' known host: last access updated
        ' GetConnected gives an ArrayList of names, cast to strings for the comparison.
        Assert.Equal({"PC1", "PC2"}, CType(db.GetConnected(), ArrayList).Cast(Of String))
        Assert.Equal(1, Count("Connected", "ComputerName = 'PC2' AND LastAccess = " & (D + 5)))
        Assert.True(db.RemoveConnected("PC2"))
        Assert.Equal({"PC1"}, CType(db.GetConnected(), ArrayList).Cast(Of String))
        Assert.False(db.PurgeConnected()) ' no scanner process here: nothing purged
        Assert.Equal(1, db.GetConnected().Count)
        ' DeleteConnected takes an array of names; removing PC1 empties the table.
        db.DeleteConnected({"PC1"})
        Assert.Empty(db.GetConnected())
    End Sub
#End Region

#Region "SNMP, alerts, syslog"
    <Fact>
    Public Sub Mib_IsFoundByGetMIB()
        Assert.True(db.AddMIB("Cisco", "Router", "1.3.6.1.4.1.9.1", "1.3.6.1.4.1.9.2", "", "", D))
        Assert.True(db.AddMIB("HP", "Printer", "1.3.6.1.4.1.11.1", "1.3.6.1.4.1.11.2", "", "", D))
        ' NewOID is the fourth argument passed to AddMIB.
        Assert.Equal({"Cisco Router 1.3.6.1.4.1.9.2", "HP Printer 1.3.6.1.4.1.11.2"}, db.GetMIB().Select(Function(m) m.Vendor & " " & m.Type & " " & m.NewOID))
        Assert.Single(db.GetMIB("Vendor = 'HP'"))
    End Sub

    <Fact>
    Public Sub SnmpDevices_OneRowPerAddress_AndOidValues()
        Assert.True(db.AddSMNP("1.3.6.1.4.1.9.1.1", "core-sw", "1.3.6.1.2.1.1", "ciscoSystems", "SWITCH", "100", "noc", "rack 1", "SW", "switch.png", "10.0.0.5"))
        Assert.True(db.AddSMNP("1.3.6.1.4.1.11.2.3", "printer", "1.3.6.1.2.1.1", "HP", "PRINTER", "50", "it", "floor 1", "PR", "printer.png", "10.0.0.6"))
        Assert.True(db.AddSMNP("1.3.6.1.4.1.9.1.1", "core-sw-b", "1.3.6.1.2.1.1", "ciscoSystems", "SWITCH", "200", "noc", "rack 2", "SW", "switch.png", "10.0.0.5"))
        Assert.Equal({"1.3.6.1.4.1.9.1.1|core-sw-b|1.3.6.1.2.1.1|ciscoSystems|SWITCH|200|noc|rack 2|SW|switch.png|10.0.0.5",
                      "1.3.6.1.4.1.11.2.3|printer|1.3.6.1.2.1.1|HP|PRINTER|50|it|floor 1|PR|printer.png|10.0.0.6"},
                     db.GetSMNP().Select(Function(x) String.Join("|", x.Id_device, x.Name, x.OID, x.OIDDescription, x.Description, x.UpTime, x.Contact, x.Location, x.Type, x.Ico, x.IP)))
        ' AddOID stores the DateTime as epoch seconds, read back as DatePC; the two values differ
        ' by 86400, the one day between the dates passed.
        Assert.True(db.AddOID("10.0.0.5", "1.3.6.1.2.1.1.5.0", "core-sw", New DateTime(2024, 1, 2)))
        Assert.True(db.AddOID("10.0.0.5", "1.3.6.1.2.1.1.3.0", "12345", New DateTime(2024, 1, 3)))
        Assert.Equal({"10.0.0.5|1.3.6.1.2.1.1.5.0|core-sw|1704153600", "10.0.0.5|1.3.6.1.2.1.1.3.0|12345|1704240000"},
                     db.GetOID("IP = '10.0.0.5'").Select(Function(x) String.Join("|", x.IP, x.OID, x.Value, x.DatePC)))
    End Sub

    <Fact>
    Public Sub Alerts_AddUpdateGet()
        Assert.True(db.AddAlert("SMNP", "cpu", "q1", "noc@example.org", "", "1", "5", "10", "1"))
        Assert.True(db.AddAlert("SMNP", "disk", "q2", "noc@example.org", "", "1", "5", "10", "1"))
        ' The last argument is the old query q1; after the update the row carries q1b and the
        ' quoted Bob's.
        Assert.True(db.UpdateAlert("SMNP", "cpu", "q1b", "Bob's", "0", "6", "11", "0", "q1"))
        ' Date reads 0 on both rows, since neither AddAlert nor UpdateAlert is given one.
        Assert.Single(db.GetAlert("Name = 'cpu' AND Query = 'q1b' AND Enabled = '0' AND Reset = '11'"))
        ' Alert(Id, ObjectTM, Name, Recurrence, Concatenation, Email, Date, Query, Recover)
        Assert.Equal({"1|SMNP|cpu|6|Bob's|noc@example.org|0|q1b|0", "2|SMNP|disk|5||noc@example.org|0|q2|1"},
                     db.GetAlert().Select(Function(a) String.Join("|", a.AlertId, a.ServiceName, a.ElementName, a.Severity, a.ModuleAlert, a.Caption, a.Timestamp, a.Message, a.Historique)))
    End Sub

    <Fact>
    Public Sub RemoveAlertAudit_NeedsAField_ThenRemovesTheComputersRow()
        Dim id = AddPc("PC1")
        db.AddTabVar("ALERT", "PC1", "cpu")
        ' An empty field makes RemoveAlertAudit return False without deleting, as the count after
        ' it shows.
        Assert.False(db.RemoveAlertAudit("ALERT", "", "cpu"))
        Assert.Equal(1, Count("TabVar", "Field = 'PC1' AND Value = 'cpu'"))
        Assert.True(db.RemoveAlertAudit("ALERT", CStr(id), "cpu")) ' Field is the computer id, the row is under its name
        Assert.Equal(0, Count("TabVar", "Field = 'PC1' AND Value = 'cpu'"))
    End Sub

    <Fact>
    Public Sub Syslog_AddSyslogBuildsTheInsert_GetSyslogFiltersAndLimits()
        ' AddSyslog only builds and returns SQL text; nothing is stored until AddSyslogFile runs
        ' the two joined statements.
        Dim sql = db.AddSyslog("host1", "kern", "3", "sshd", "it's down", D) & db.AddSyslog("host2", "user", "4", "cron", "ok", D + 1)
        db.AddSyslogFile(sql)
        ' Newest first: host2 at D + 1 before host1 at D, and the apostrophe in the message reads
        ' back intact.
        Assert.Equal({"host2|4|user|ok|cron|" & (D + 1), "host1|3|kern|it's down|sshd|" & D},
                     db.GetSyslog().Select(Function(x) String.Join("|", x.Host, x.Severity, x.Facility, x.Message, x.Identifier, x.DatePC)))
        ' The stored message holds one apostrophe, so the SQL condition doubles it.
        Assert.Single(db.GetSyslog("Host = 'host1' AND Message = 'it''s down' AND Severity = '3'"))
        ' The limit is accepted as text or as a number; either way one row comes back.
        Assert.Single(db.GetSyslog(Nothing, "1"))
        Assert.Single(db.GetSyslog(Nothing, 1))
        ' GetSyslogHost gives each host once, in name order.
        Assert.Equal({"host1", "host2"}, db.GetSyslogHost())
    End Sub

    <Fact>
    Public Sub SyslogConfig_AddUpdateLinkAndRemove()
        ' AddSyslogConfig reports success as the text True, not a Boolean.
        Assert.Equal("True", db.AddSyslogConfig("ssh", "g1", "1", "^sshd", "c1", "1"))
        ' The extra True makes this entry a template, the one RemoveSyslogConfigTempalte deletes
        ' later.
        db.AddSyslogConfig("cron", "g2", "1", "^cron", "c2", "1", True)
        db.AddSyslogConfig("kern", "g3", "1", "^kernel", "c3", "1")
        db.UpdateSyslogConfig("ssh", "g1", "0", "^sshd\[", "c1", "0", Nothing) ' template left as it was
        Assert.Single(db.GetSyslogConfig("Description = 'ssh' AND Enabled = '0' AND RegEx = '^sshd\[' AND Template = '0'"))
        ' UpdateSyslogConfigColum moves the entry whose columns are c3 into group g9.
        db.UpdateSyslogConfigColum("g9", "c3")
        Assert.Single(db.GetSyslogConfig("IdGroup = 'g9'"))
        Assert.Equal(3, CInt(db.GetSyslogConfig(Nothing, 1).Single().Id)) ' the last one only
        ' SyslogConfig(Id, RegEx, DefaultSeverity, Enabled, Columns, Date, Description, IdGroup): Add stores no severity or date
        Assert.Equal({"3|^kernel||1|c3|0|kern|g9", "2|^cron||1|c2|0|cron|g2", "1|^sshd\[||0|c1|0|ssh|g1"},
                     db.GetSyslogConfig().Select(Function(x) String.Join("|", x.Id, x.RegEx, x.DefaultSeverity, x.Status, x.ColumnHeaders, x.Timestamp, x.Infos, x.MatchGroup)))
        ' Only the cron entry is a template, so ssh in g1 and kern in g9 remain, each removed by
        ' one of the next two calls.
        db.RemoveSyslogConfigTempalte()
        Assert.Equal(2, db.GetSyslogConfig().Count)
        db.RemoveSyslogConfig_DescGroup("ssh", "g1")
        db.RemoveSyslogConfigByIdGroup("g9")
        Assert.Empty(db.GetSyslogConfig())
    End Sub
#End Region

#Region "Security events"
    <Fact>
    Public Sub Events_PlainRowsReadBackByGetEventoUnencrypted()
        ' The computer name is passed in lower case; it reads back upper-cased.
        Assert.True(db.AddEvento("pc1", New Evento(0, "4624", "Security", "Logon", "logon ok", "bob", "CORP", "Kerberos", "text", D, "2024-01-02 03:04:05", 0)))
        Assert.True(db.AddEvento("pc2", New Evento(0, "4625", "Security", "Logon", "bad password", "eve", "CORP", "NTLM", "text", D + 1, "2024-01-02 03:04:06", 0)))
        Dim ev = db.GetEventoUnencrypted()
        ' Newest first by DatePC: pc2's event at D + 1 before pc1's at D.
        Assert.Equal({"PC2 4625 Security Logon bad password eve CORP NTLM " & (D + 1), "PC1 4624 Security Logon logon ok bob CORP Kerberos " & D},
                     ev.Select(Function(e) String.Join(" ", e.Id_Computer, e.IdEvent, e.Source, e.Type, e.Description, e.UserName, e.Domain, e.AuthProcess, e.Datepc)))
        ' DateT is parsed from the text date given to Evento.
        Assert.Equal(New DateTime(2024, 1, 2, 3, 4, 6), CDate(ev(0).DateT))
        ' The condition uses the lower-case name as stored, though the name returned is
        ' upper-cased.
        Assert.Single(db.GetEvento("ComputerName = 'pc1'"))
        ' The third argument limits the result to one row.
        Assert.Single(db.GetEvento(Nothing, Nothing, 1))
    End Sub

    <Fact>
    Public Sub Events_GroupedAndLimited_OneRowPerGroup()
        ' pc1 gets two identical events and pc2 one; grouping by ComputerName with a limit of 5
        ' gives one row per computer, 2 in all, from both readers.
        For Each host In {"pc1", "pc1", "pc2"}
            db.AddEvento(host, New Evento(0, "4624", "Security", "Logon", "logon ok", "bob", "CORP", "Kerberos", "text", D, "2024-01-02 03:04:05", 0))
        Next
        Assert.Equal(2, db.GetEvento(Nothing, "ComputerName", 5).Length)
        Assert.Equal(2, db.GetEventoUnencrypted(Nothing, "ComputerName", 5).Length)
    End Sub

    <Fact>
    Public Sub GetEvento_DecryptsRowsWhoseDateIsEncrypted()
        Dim aes As New AES_Encryptor()
        ' Each field, the epoch date as text included, is encrypted with the database's own key
        ' pippa, so GetEvento has to decrypt each one.
        Dim enc = Function(s As String) aes.AES_Encrypt(s, db.pippa)
        db.AddEvento(enc("pc9"), New Evento(0, enc("4625"), enc("Security"), enc("Logon"), enc("bad password"), enc("eve"), enc("CORP"), enc("NTLM"), enc("text"), enc(CStr(D)), "2024-01-02 03:04:05", 0))
        Dim e = db.GetEvento().Single()
        ' The name comes back decrypted and upper-cased, and the date as the plain epoch number.
        Assert.Equal("PC9 4625 Security Logon bad password eve CORP NTLM text " & D,
                     String.Join(" ", e.Id_Computer, e.IdEvent, e.Source, e.Type, e.Description, e.UserName, e.Domain, e.AuthProcess, e.Message, e.Datepc))
    End Sub

    ''' <summary>
    ''' Builds a 40-line message joined with CRLF, each given entry at its index and a dash on every
    ''' other line, encrypted with pippa; the conversion reads its fields by these line positions.
    ''' </summary>
    Private Function Message(lines As Dictionary(Of Integer, String)) As String
        Return New AES_Encryptor().AES_Encrypt(String.Join(vbCrLf, Enumerable.Range(0, 40).Select(Function(i) If(lines.ContainsKey(i), lines(i), "-"))), db.pippa)
    End Function

    <Fact>
    Public Sub ConvertEvent_4624_ReadsTheLinesOfTheDecryptedMessage()
        ' Traced from the check below: index 9 gives Source, 18 Description, 19 UserName after the
        ' backslash, 32 AuthProcess after the backslash and 36 Domain as the file name of the
        ' path; Audit, the text before the underscore, is the Type.
        Dim msg = Message(New Dictionary(Of Integer, String) From {
            {9, "0x3E7"}, {18, "S-1-5-21-1"}, {19, "CORP\WS01"}, {32, "CORP\alice"}, {36, "C:\Windows\System32\lsass.exe"}})
        Dim ev As Evento = db.Convert_event_to_new_Unencrypted("pc01", "Audit_4624", msg, D)
        ' Evento(Computername, Type, EventID, Kind, User_SID, Domain, Path, user, Message, Data, date, 0)
        Assert.Equal("PC01 4624 0x3E7 Audit S-1-5-21-1 WS01 lsass.exe alice",
                     String.Join(" ", ev.Id_Computer, ev.IdEvent, ev.Source, ev.Type, ev.Description, ev.UserName, ev.Domain, ev.AuthProcess))
        ' The message is kept as received, still encrypted.
        Assert.Equal(msg, ev.Message)
        Assert.Equal(ManagementDate.EpochToDateTime(D), ev.DateT)
    End Sub

    <Fact>
    Public Sub ConvertEvent_551IsLoginOk_EmptyCodeGivesNothing_NoUnderscoreThrows()
        ' For code 551, index 2 after the backslash gives Description S-1, index 4 gives UserName
        ' WS01, and Type becomes Login_ok.
        Dim ev As Evento = db.Convert_event_to_new_Unencrypted("pc01", "A_551", Message(New Dictionary(Of Integer, String) From {{2, "CORP\S-1"}, {4, "CORP\WS01"}}), D)
        Assert.Equal("Login_ok S-1 WS01", String.Join(" ", ev.Type, ev.Description, ev.UserName))
        Assert.Equal("4800", db.Convert_event_to_new_Unencrypted("pc01", "A_4800", Message(New Dictionary(Of Integer, String)), D).IdEvent) ' unknown code
        ' A code of only a space gives Nothing, even with an empty message.
        Assert.Null(db.Convert_event_to_new_Unencrypted("pc01", "A_ ", "", D))
        ' Without an underscore there is no code part and the call throws
        ' IndexOutOfRangeException.
        Assert.Throws(Of IndexOutOfRangeException)(Sub() db.Convert_event_to_new_Unencrypted("pc01", "4624", "", D))
    End Sub
#End Region

#Region "Users"
    <Fact>
    Public Sub Users_GroupedByName_AndReadWithoutTheView()
        ' Arguments are computer id, name, domain, role, address and scan date, then optionally
        ' last password date and enabled flag, which read back empty where not given.
        db.AddUser(1, "bob", "CORP", "Users", "10.0.0.1", D)
        db.AddUser(2, "bob", "CORP", "Users", "10.0.0.2", D + 1)
        db.AddUser(2, "eve", "CORP", "Admins", "10.0.0.2", D + 2, "2024-01-01", "True")
        ' Grouping by user gives one row per name, eve first.
        Assert.Equal({"eve", "bob"}, db.GetUser(Nothing, "user").Select(Function(u) u.Username))
        Dim all = db.GetUser_NO_VISTA()
        ' Without the view every row comes back, newest first: eve at D + 2, then bob at D + 1 and
        ' at D.
        Assert.Equal({"2|eve|CORP|Admins|10.0.0.2|2024-01-01|True", "2|bob|CORP|Users|10.0.0.2||", "1|bob|CORP|Users|10.0.0.1||"},
                     all.Select(Function(u) String.Join("|", u.Id_Computer, u.Username, u.Domain, u.DomainRole, u.IP, u.LastPasswdSet, u.Enabled)))
        Assert.Equal({"eve"}, db.GetUser_NO_VISTA("user = 'eve'").Select(Function(u) u.Username))
        ' Grouped by user, three rows become two.
        Assert.Equal(2, db.GetUser_NO_VISTA(Nothing, "user").Length)
    End Sub
#End Region

    <Fact>
    Public Sub License_StoresASerialThatGetIfIsLicensedAccepts()
        ' A fresh store holds no serial, so it is not licensed until License stores one.
        Assert.False(db.GetIfIsLicensed())
        Assert.True(db.License())
        Assert.True(db.GetIfIsLicensed())
    End Sub

End Class
