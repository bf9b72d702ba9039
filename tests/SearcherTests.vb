Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit
Imports CommonLibrary
Imports CommonLibrary.ITAssetTool.DataType

' Searcher's Windows inventory on the stand-ins: WMI from stubs/wmi/wmi-computer.txt (computer WIN-DESK01), Mono's
' file-backed registry and event log in a temp folder filled below, the directory from stubs/ldap (slapd on
' 127.0.0.1:3389, started by stubs/start-peers.sh). "WIN-DESK01" is a remote host (credentials are passed on).
Public Class SearcherStandIns
    Implements IDisposable
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "itat-searcher-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' Mono keeps HKLM under MONO_REGISTRY_PATH and HKCU under ~/.mono/registry, each read once per process:
        ' both stores are pointed into the temp folder.
        Dim handler = GetType(RegistryKey).Assembly.GetType("Microsoft.Win32.KeyHandler")
        handler.GetField("machine_store", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Path.Combine(Dir, "machine"))
        handler.GetField("user_store", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Path.Combine(Dir, "user"))
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(Dir, "eventlog"))

        Const U = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"
        Put(Registry.LocalMachine, U & "7-Zip", "DisplayName", "7-Zip 23.01 (x64)" & vbNullChar, "DisplayVersion", "23.01", "Publisher", "Igor Pavlov", "InstallDate", "20230402")
        Put(Registry.LocalMachine, U & "Notepad++", "DisplayName", "Notepad++ (64-bit x64)", "Publisher", "Notepad++ Team")
        Put(Registry.LocalMachine, U & "KB5034441", "Publisher", "Microsoft Corporation")
        Put(Registry.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\{26A24AE4}", "DisplayName", "Java 8 Update 401", "DisplayVersion", "8.0.4010.10", "Publisher", "Oracle Corporation")
        Put(Registry.CurrentUser, U & "OneDriveSetup.exe", "DisplayName", "Microsoft OneDrive", "DisplayVersion", "24.101.0519.0010", "Publisher", "Microsoft Corporation")
        Put(Registry.LocalMachine, "SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ReleaseId", "2009", "EditionID", "Professional", "InstallDate", 1680341400)
        Put(Registry.LocalMachine, "Software\Microsoft\Windows\CurrentVersion\Run", "SecurityHealth", "%windir%\system32\SecurityHealthSystray.exe", "RtkAudUService", "C:\Windows\System32\RtkAudUService64.exe -background")
        Put(Registry.ClassesRoot, "Word.Application\CurVer", "", "Word.Application.14")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub

    Private Shared Sub Put(hive As RegistryKey, key As String, ParamArray nameValues() As Object)
        Using k = hive.CreateSubKey(key)
            For i = 0 To nameValues.Length - 1 Step 2
                k.SetValue(CStr(nameValues(i)), nameValues(i + 1))
            Next
        End Using
    End Sub
End Class

Public Class SearcherTests
    Implements IClassFixture(Of SearcherStandIns)

    Private Const Remote = "WIN-DESK01"
    Private ReadOnly Fx As SearcherStandIns

    Public Sub New(fx As SearcherStandIns)
        Me.Fx = fx
    End Sub

    Private Shared Function Lst(Of T)(o As Object) As List(Of T)
        Return CType(o, IEnumerable).Cast(Of T)().ToList()
    End Function

    ' ---- computer, BIOS, uptime, chassis ----

    <Fact>
    Public Sub Computer_LocalBiosSerialAndMemory()
        Assert.Equal("CZC1234XYZ", Searcher.GetSerialNumberBios())
        Dim c As Computer = Searcher.GetComputer()
        Assert.Equal({"Contoso Computers", "OptiDesk 7000", "16384", "CZC1234XYZ"}, {c.Manufacturer, c.Model, c.PhisycalMemory, c.Serial})
    End Sub

    <Fact>
    Public Sub Bios_Remote()
        Dim b As BIOS = Searcher.GetBios_new(Remote, "admin", "pw", "CONTOSO")
        Assert.Equal({"Contoso BIOS", "1.14.0", #3/15/2023#}, {b.Brand, b.Version, b.BiosDate})
    End Sub

    <Fact>
    Public Sub UpTime_SinceLastBoot()
        ' LastBootUpTime 2024-06-01 08:00 at UTC+2.
        Dim boot = New DateTime(2024, 6, 1, 6, 0, 0, DateTimeKind.Utc).ToLocalTime()
        Dim up As TimeSpan = Searcher.GetUpTime_new(Remote, "admin", "pw", "CONTOSO")
        Assert.InRange((Now - boot - up).TotalSeconds, 0, 60)
    End Sub

    ' ---- CPU, disks, video, monitors, resolution ----

    <Fact>
    Public Sub PhysicalDisks_RemoteInGigabytes()
        ' The card reader has no Size: the first query fails on it and the fallback lists the drives anew.
        Dim disks = Lst(Of PhysicalDisk)(Searcher.GetDiskPhisical_new(Remote, "admin", "pw", "CONTOSO"))
        Assert.Equal({"465.76", "931.51"}, disks.Select(Function(d) d.Size))
    End Sub

    <Fact>
    Public Sub Video_DriverDateParsed()
        Dim v = Lst(Of Video)(Searcher.GetVideo_new(Remote, "admin", "pw", "CONTOSO")).Single()
        Assert.Equal({"Intel(R) UHD Graphics 630", 1073741824UL, "27.20.100.9664", #6/9/2021#}, {v.Name, v.Ram, v.DriverVersion, v.DriverDate})
    End Sub

    <Fact>
    Public Sub Displays_MonitorIdsAndSize()
        ' WmiMonitorID is in root\wmi, for this host too.
        For Each host In {Remote, Local}
            Assert.Equal({"GSM", "DEL"}, Lst(Of Display)(Searcher.GetDisplay_new(host, "admin", "pw", "CONTOSO")).Select(Function(d) d.Name))
        Next
        ' 53 x 30 cm: sqrt(20.87^2 + 11.81^2) = 23.98 in.
        Assert.Equal(24.0, Searcher.GetMonitorSize_new(Remote, "admin", "pw", "CONTOSO"))
    End Sub

    <Fact>
    Public Sub Resolution_WidthByHeightOverLocatorAndHeightByWidthLocally()
        Assert.Equal("1920x1080", Searcher.GetResolutionNew(Remote, "admin", "pw", "CONTOSO"))
        Assert.Equal("1080x1920", Searcher.GetResolution())
    End Sub

    ' ---- printers, shares, network ----

    <Fact>
    Public Sub Printers_EachKeepsItsOwnStatus()
        ' Office Laser reports 3 (idle); Label Printer reports 2, none of the mapped codes.
        Dim printers = Lst(Of Printer)(Searcher.GetPrinter_New(Remote, "admin", "pw", "CONTOSO"))
        Assert.Equal({"Idle", "Unknown"}, printers.Select(Function(p) p.Status))
    End Sub

    <Fact>
    Public Sub Shares_Remote()
        Assert.Equal(2, Lst(Of Share)(Searcher.GetShare_new(Remote, "admin", "pw", "CONTOSO")).Count)
    End Sub

    <Fact>
    Public Sub Network_AdaptersWithIpv4AndDns()
        ' The Hyper-V adapter has an address but neither gateway nor DNS servers (both NULL): it is listed too.
        For Each nets In {Lst(Of Network)(Searcher.GetNetwork_New(Remote, "admin", "pw", "CONTOSO")), Lst(Of Network)(Searcher.GetNetwork())}
            Assert.Equal({"192.168.10.25", "192.168.20.31", "172.20.16.1"}, nets.Select(Function(n) n.IPAddress))
            Assert.Equal({"192.168.10.1;8.8.8.8", "192.168.20.1", ""}, nets.Select(Function(n) n.DNS))
        Next
    End Sub

    ' ---- operating system, services, processes, startup ----

    <Fact>
    Public Sub OperatingSystem_LocalWithReleaseFromRegistry()
        Dim os As IATOperatingSystem = Searcher.GetOperatingSystem(" KEY-1 ")
        Assert.Equal({"10.0.19045 Build 2009", "KEY-1", "64-bit"}, {os.VersionOS, os.OSKey, os.BitOS})
    End Sub

    <Fact>
    Public Sub OperatingSystem_Remote_EmptyKeyBecomesNotFound()
        Dim os As IATOperatingSystem = Searcher.GetOperatingSystem_New(Remote, "admin", "pw", "CONTOSO", "")
        Assert.Equal({"Microsoft Windows 10 Pro", "Not found"}, {os.NameOS, os.OSKey})
        Assert.StartsWith("10.0.19045", os.VersionOS)
    End Sub

    <Fact>
    Public Sub Services_LocalAndRemote()
        Assert.Equal({"Spooler", "WinDefend"}, Lst(Of Service)(Searcher.GeServices()).Select(Function(s) s.Name))
        ' GeServicesNew passes the service name second (Description) and its type first.
        Assert.Equal({"Spooler", "WinDefend"}, Lst(Of Service)(Searcher.GeServicesNew(Remote, "admin", "pw", "CONTOSO")).Select(Function(s) s.Description))
    End Sub

    <Fact>
    Public Sub Processes_WorkingSetInKilobytes()
        For Each procs In {Lst(Of IATProcess)(Searcher.GetProcess()), Lst(Of IATProcess)(Searcher.GetProcess_new(Remote, "admin", "pw", "CONTOSO"))}
            Assert.Equal({"explorer.exe|102400", "MsMpEng.exe|204800"}, procs.Select(Function(p) p.NameProcess & "|" & p.MemoryProcess))
        Next
    End Sub

    <Fact>
    Public Sub Startup_WmiCommandsThenRunKey()
        Dim rows = Lst(Of Startup)(Searcher.GetStartup())
        Assert.Equal({"OneDrive", "SecurityHealth", "RtkAudUService"}, rows.Select(Function(s) CStr(s.Name)))
        ' A Run key row carries its fields in the WMI rows' slots: caption = value name, command = value data.
        Dim run = rows(1)
        Assert.Equal({"SecurityHealth", "%windir%\system32\SecurityHealthSystray.exe", "HKEY LOCAL MACHINE"}, {run.Caption, run.Command, run.Location})
    End Sub

    ' ---- software, Office, antivirus, install date ----

    <Fact>
    Public Sub Software_RemoteProducts()
        Dim sw = Lst(Of Software)(Searcher.GetSoftware_new(Remote, "admin", "pw", "CONTOSO"))
        Assert.Equal({"7-Zip 23.01 (x64 edition)|Igor Pavlov", "Microsoft Visual C++ 2019 X64 Minimum Runtime - 14.29.30133|Microsoft Corporation"},
                     sw.Select(Function(s) s.NomeSoftware & "|" & s.Vendor))
    End Sub

    <Fact>
    Public Sub Software_LocalUninstallKeys_64BitAndUserPassesOnceEach()
        ' SystemType "x64-based PC" opens the 64-bit, Wow6432Node and per-user passes; the 32-bit pass reads the
        ' same keys again here (one registry view under Mono) and adds nothing twice. A key without a name is skipped.
        Dim sw = Lst(Of Software)(Searcher.GetSoftware())
        Assert.Equal({"7-Zip 23.01 (x64)|23.01|Igor Pavlov", "Java 8 Update 401|8.0.4010.10|Oracle Corporation",
                      "Microsoft OneDrive|24.101.0519.0010|Microsoft Corporation", "Notepad++ (64-bit x64)|-|Notepad++ Team"},
                     sw.Select(Function(s) s.NomeSoftware & "|" & s.VersioneSoftware & "|" & s.Vendor).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub TrimNulls_CutsAtFirstNull()
        Assert.Equal({"7-Zip", "", "abc"}, {Searcher.TrimNulls("7-Zip" & vbNullChar & vbNullChar & vbNullChar), Searcher.TrimNulls(vbNullChar & "x"), Searcher.TrimNulls("abc")})
    End Sub

    <Fact>
    Public Sub Office_FromWordCurVer()
        Assert.Equal("Office 2010", Searcher.GetOfficeVersion())
        Assert.Equal("Word.Application.14", Searcher.GetOfficeVersionNew())
    End Sub

    <Fact>
    Public Sub Antivirus_ProductStateDigits()
        ' Defender 0x60100: off, up to date; Contoso 0x41010: on, out of date.
        For Each av In {Searcher.GetAntivirus(), Searcher.GetAntivirus_new(Remote, "admin", "pw", "CONTOSO"), Searcher.GetAntivirus_newList(Remote, "admin", "pw", "CONTOSO")}
            Assert.Equal({"Windows Defender|False|True", "Contoso Endpoint Protection|True|False"},
                         Lst(Of Antivirus)(av).Select(Function(a) a.Name & "|" & a.Enabled & "|" & a.Updated))
        Next
    End Sub

    <Fact>
    Public Sub PurchaseDate_FromInstallDate()
        Assert.Equal(1680341400, Searcher.GetPurchaseDate())
    End Sub

    ' ---- users and groups, directory ----

    <Fact>
    Public Sub Users_LocalAccountsAndCurrentUser()
        Assert.Equal({"alice", "Administrator"}, Lst(Of IATUser)(Searcher.GetLocalUser_new(Remote, "admin", "pw", "CONTOSO")).Select(Function(u) u.Username))
        Dim cur As IATUser = Searcher.GetUser()
        Assert.Equal("WIN-DESK01\alice", cur.Domain)
        Assert.False(String.IsNullOrEmpty(cur.Username))
    End Sub

    <Fact>
    Public Sub Groups_MembersAndAdministratorCheck()
        ' Member name, then the member's domain.
        Assert.Equal({"Administrator@WIN-DESK01", "alice@WIN-DESK01"}, Searcher.GetLocalGroupMembers(Remote))
        Assert.Equal({"True", "False"}, {Searcher.GetAdministrators_local(Remote, "admin", "pw", "CONTOSO", "alice"),
                                         Searcher.GetAdministrators_local(Remote, "admin", "pw", "CONTOSO", "mallory")})
    End Sub

    <Fact>
    Public Sub DirectoryUser_LastLogonFromLdap()
        ' The first member of the first local group (Administrator) looked up in dc=contoso,dc=local.
        Dim u As IATUser = Searcher.GetUser_new("localhost", "admin", "pw", "127.0.0.1:3389/dc=contoso,dc=local")
        Dim lastLogon = ManagementDate.DateTimeToEpoch(New DateTime(2024, 5, 31, 9, 50, 0, DateTimeKind.Utc).ToLocalTime())
        Assert.Equal({"Administrator", "127.0.0.1", CStr(lastLogon)}, {u.Username, u.IP, u.LastPasswdSet})
    End Sub

    <Fact>
    Public Sub DirectoryGroup_FoundByName()
        Dim s As Object = New Searcher()
        Dim root = s.GetDirectoryEntry()
        Assert.Equal("LDAP://RootDSE", root.Path)
        root.Path = "LDAP://127.0.0.1:3389/ou=Groups,dc=contoso,dc=local"
        Dim group = s.GetGroupByName(root, "CN=Administrators")
        Assert.Equal(2, group.Properties("member").Count)
    End Sub

    ' ---- security events ----

    <Fact>
    Public Sub SecurityEvents_OverWmi()
        ' Window from one day (and some hours) before 2024-06-01 12:00.
        Dim lastdate = CStr(ManagementDate.DateTimeToEpoch(#6/1/2024 12:00:00 PM#))
        Dim all = Lst(Of Evento)(Searcher.read_event_new("alice", Remote, "admin", "pw", "CONTOSO", lastdate, False))
        Assert.Equal({"WIN-DESK01|LogOnRDP4624", "WIN-DESK01|FailedLoginRDP4625", "WIN-DESK01|UserCreationRDP4720", "WIN-DESK01|Loggeoff551"},
                     all.Select(Function(e) e.Id_Computer & "|" & e.Source))
        ' Selective: only records naming one of the admins (mallory's failed logon is left out).
        Dim mine = Lst(Of Evento)(Searcher.read_event_new("bob,alice", Remote, "admin", "pw", "CONTOSO", lastdate, True))
        Assert.Equal({"LogOnRDP4624", "UserCreationRDP4720", "Loggeoff551"}, mine.Select(Function(e) e.Source))
        ' No lastdate: the last two days only.
        Assert.Empty(Lst(Of Evento)(Searcher.read_event_new("alice", Remote, "admin", "pw", "CONTOSO", "", False)))
    End Sub

    <Fact>
    Public Sub SecurityEvents_LocalLog()
        ' Entries carry their fields at the line positions read_event reads (6 user, 8 logon type, 14 workstation).
        LogEntry(4624, "alice", "2", "PC-ALICE")
        LogEntry(4624, "mallory", "2", "PC-MALLORY")
        LogEntry(4634, "alice")
        LogEntry(4647, "alice")
        LogEntry(4625, "mallory")
        LogEntry(4624, "ITadmin", "10", "PC-IT")
        LogEntry(551, "ITadmin")
        LogEntry(551, "mallory")
        ' Two admins: alice's logon and first logoff are kept, mallory's logon is not; failed logons and 551 logoffs
        ' are kept for all, each once.
        Dim ev = Lst(Of Evento)(Searcher.read_event("alice,ITadmin", "WIN-DESK01"))
        Dim machine = Environment.MachineName.Split("."c)(0)
        Assert.Equal({"PC-ALICE|LogOnRDP4624", machine & "|Loggeoff4634", "WIN-DESK01|FailedLoginRDP4625", "PC-IT|LogOnRDP4624",
                      machine & "|Loggeoff551", machine & "|Loggeoff551"}, ev.Select(Function(e) e.Id_Computer & "|" & e.Source))
    End Sub

    Private Shared Sub LogEntry(id As Integer, user As String, Optional logonType As String = "", Optional station As String = "")
        Const Src = "Microsoft-Windows-Security-Auditing"
        If Not EventLog.SourceExists(Src) Then EventLog.CreateEventSource(Src, "ALL")
        Dim l(15) As String
        l(0) = "Event " & id
        l(6) = vbTab & "Account Name:" & vbTab & vbTab & user
        If logonType <> "" Then l(8) = vbTab & "Logon Type:" & vbTab & vbTab & logonType
        If station <> "" Then l(14) = vbTab & "Workstation Name:" & vbTab & station
        EventLog.WriteEntry(Src, String.Join(vbCrLf, l), EventLogEntryType.SuccessAudit, id)
    End Sub

    ' ---- calls that bind "winmgmts:" monikers (Searcher.Moniker.vb); Local is this host ----

    Private Shared ReadOnly Local As String = Net.Dns.GetHostName()

    <Fact>
    Public Sub Moniker_ComputerSerialFromBios()
        Dim c As Computer = Searcher.GetComputer_new(Remote, "admin", "pw", "CONTOSO", "", "", "", "", "", "")
        Assert.Equal({"WIN-DESK01", "CZC1234XYZ"}, {c.ComputerName, c.Serial})
    End Sub

    <Fact>
    Public Sub Moniker_BiosAndUpTime()
        Dim b As BIOS = Searcher.GetBios()
        Assert.Equal({"Contoso BIOS", "1.14.0", #3/15/2023#}, {b.Brand, b.Version, b.BiosDate})
        Dim up As TimeSpan = Searcher.GetUpTime()
        Assert.InRange((Now - New DateTime(2024, 6, 1, 6, 0, 0, DateTimeKind.Utc).ToLocalTime() - up).TotalSeconds, 0, 60)
    End Sub

    <Fact>
    Public Sub Moniker_DesktopIsNoNotebook()
        ' No battery, chassis type 3 (desktop).
        Assert.Equal({False, False}, {Searcher.GetNotebook(), Searcher.GetNotebook_new(Local, "admin", "pw", "CONTOSO")})
    End Sub

    <Fact>
    Public Sub Moniker_LaptopIsNotebook()
        ' A laptop on AC power: its battery reports status 2, its enclosure chassis type 10 (notebook).
        Dim laptop = Path.Combine(Fx.Dir, "wmi-laptop.txt")
        Directory.CreateDirectory(Fx.Dir)
        File.WriteAllLines(laptop, {"[root\cimv2:Win32_Battery]", "DeviceID = 1234Contoso", "BatteryStatus:int = 2", "[root\cimv2:Win32_SystemEnclosure]", "ChassisTypes:uint16[] = 10"})
        WmiStub.WmiRepository.DataFile = laptop : WmiStub.WmiRepository.Reset()
        Try
            Assert.Equal({True, True}, {Searcher.GetNotebook(), Searcher.GetNotebook_new(Remote, "admin", "pw", "CONTOSO")})
        Finally
            WmiStub.WmiRepository.DataFile = Nothing : WmiStub.WmiRepository.Reset()
        End Try
    End Sub

    <Fact>
    Public Sub Moniker_ProcessorsLocalAndRemote()
        For Each cpus In {Lst(Of Processor)(Searcher.GetProcessor()), Lst(Of Processor)(Searcher.GetProcessor_new(Remote, "admin", "pw", "CONTOSO"))}
            Assert.Equal({"CPU0|GenuineIntel"}, cpus.Select(Function(c) c.Id_Processor & "|" & c.Name))
        Next
    End Sub

    <Fact>
    Public Sub Moniker_VolumesAndPhysicalDisks()
        For Each vols In {Lst(Of Disk)(Searcher.GetDisk()), Lst(Of Disk)(Searcher.GetDisk_new(Local, "admin", "pw", "CONTOSO"))}
            Assert.Equal({"6A2B9C1D|499460567040", "4C3D2E1F|1000202039296"}, vols.Select(Function(d) d.Label & "|" & d.Size))
        Next
        ' Over the fallback query, as the card reader has no Size.
        Assert.Equal({"465.76", "931.51"}, Lst(Of PhysicalDisk)(Searcher.GetDiskPhysical()).Select(Function(d) d.Size))
    End Sub

    <Fact>
    Public Sub Moniker_VideoAndShares()
        Dim v = Lst(Of Video)(Searcher.GetVideo()).Single()
        Assert.Equal({"Intel(R) UHD Graphics 630", 1073741824UL, "27.20.100.9664", #6/9/2021#}, {v.Name, v.Ram, v.DriverVersion, v.DriverDate})
        Assert.Equal({"C:\Users", "C:\Windows"}, Lst(Of Share)(Searcher.GetShare()).Select(Function(x) x.Folder))
    End Sub

    <Fact>
    Public Sub Moniker_Printers_EachKeepsItsOwnStatus()
        Assert.Equal({"Idle", "Unknown"}, Lst(Of Printer)(Searcher.GetPrinter()).Select(Function(p) p.Status))
    End Sub

    <Fact>
    Public Sub Moniker_MonitorSizeAndDesktopMonitor()
        Assert.Equal({24.0, 24.0}, {Searcher.GetMonitorSize(), Searcher.GetMonitorSize_new(Local, "admin", "pw", "CONTOSO")})
        ' GetDisplay reads ScreenWidth as bytes; Windows gives a number, so the monitor is skipped.
        Assert.Empty(Lst(Of Display)(Searcher.GetDisplay()))
    End Sub

    ' ---- network role ----

    <Fact>
    Public Sub IsAD_WhenOwnAddressIsTheDnsServer()
        ' True when any DNS server is this host's address or 127.0.0.1.
        Dim servers = File.ReadAllLines("/etc/resolv.conf").Select(Function(l) l.Trim().Split(" "c)).Where(Function(p) p(0) = "nameserver")
        Dim own = Net.Dns.GetHostByName(Net.Dns.GetHostName()).AddressList(0).ToString()
        Assert.Equal(servers.Any(Function(p) p(1) = own OrElse p(1) = "127.0.0.1"), Searcher.IS_AD())
    End Sub

End Class
