Imports System.IO
Imports System.Reflection
Imports CommonLibrary
Imports CommonLibrary.ITAssetTool.DataType
Imports Localization
Imports Renci.SshNet
Imports Xunit

' Linux inventory of SMNP over SSH (issue 8). The SSH block of ScanTimer_Tick sits behind the licence check, so the
' tests begin behind it: Module1's Parse* functions get their commands' output as captured over an SSH login to
' stubs/ssh (tests/data/linux, see its README), and what they return is stored with the Add* calls that the block
' makes, in a store of its own. Module1 is Friend in SMNP.exe: reached by reflection.
Public Class LinuxInventoryTests
    Implements IDisposable
    Private Shared ReadOnly Module1 As Type = GetType(StringTable).Assembly.GetType("SMNP.Module1", True)
    Private Const User As String = "itatscan"
    Private ReadOnly db As Database
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "linuxinv-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly idc As Integer = ManagementDate.DateTimeToEpoch(Now)

    Public Sub New()
        Directory.CreateDirectory(dir)
        Database.TEST_SetDatabaseDirectory(dir)
        Database.TEST_ResetInstances()
        db = Database.GetInstance(False, Nothing)
        Module1.GetField("ActiveDatabase").SetValue(Nothing, db)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Database.TEST_ResetInstances()
        Directory.Delete(dir, True)
    End Sub

    Private Shared Function Run(name As String, ParamArray args() As Object) As Object
        Return Module1.GetMethod(name, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Nothing, args)
    End Function

    Private Shared Function Sample(file As String) As String
        Return IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "data", "linux", file))
    End Function

    Private Function Rows(sql As String) As List(Of Dictionary(Of String, String))
        Return ReadRows(db, sql)
    End Function

    ' The block's first part: users and chage, computer/BIOS/OS from lshw + hostnamectl + dmidecode, uptime;
    ' AddComputer, AddUser, AddOS. Returns the computer's id as the block looks it up.
    Private Function StoreComputer() As Long
        Dim users As List(Of IATUser) = Run("ParselshwUser", Sample("users.txt"), User)
        Dim last = users(users.Count - 1)
        Dim user2 As New IATUser(0, last.Username, last.Domain, last.DomainRole, last.IP, Run("ParselPasswordLastChange", Sample("chage.txt"), User), last.Enabled)
        Dim hw = Sample("lshw.txt") & Sample("hostnamectl-format.txt") & Sample("dmidecode.txt")
        Dim u As String = Run("ParseUptime", Sample("uptime.txt"), User)
        TimeSpan.ParseExact(u, StringTable.GetString173(), Nothing)
        Dim compu As Computer = Run("ParselshwComputer", hw, User, idc, u)
        Dim bio As BIOS = Run("ParselshwBios", hw, User)
        compu.Cpu_Name = bio.Brand
        compu.Cpu_Current_Clock_Speed = bio.BiosDate
        compu.Cpu_Max_Clock_Speed = bio.Version
        db.AddComputer(compu, New List(Of Antivirus), idc, user2)
        Dim compId = db.Get_Last_Id_ComputerName(compu.Computer_Naming)
        db.AddUser(compId, user2.Username, user2.Domain, user2.DomainRole, user2.IP, idc, user2.LastPasswdSet, True)
        db.AddOS(compId, Run("ParselsOS", hw, User), idc)
        Return compId
    End Function

    Private Function Row(table As String, where As String) As Dictionary(Of String, String)
        Dim found = Rows("SELECT * FROM " & table & " WHERE " & where)
        Assert.True(found.Count = 1, table & " rows where " & where & ": " & found.Count)
        Return found(0)
    End Function

    ' lshw (host name "vm", no firmware or display node on this VM), /proc/uptime; lscpu without clock lines.
    <Fact>
    Public Sub HardwareIsParsedAndStored()
        Dim id = StoreComputer()
        Dim pc = Row("Computer", "Id = " & id)
        Assert.Equal("VM", pc("ComputerName"))
        Assert.Equal("00:31:37", pc("UpTime"))
        Dim CPU As Processor = Run("Parselscpu", Sample("lscpu.txt"), User)
        db.AddProcessor(id, CPU.Id_Processor, CPU.Name, CPU.Availability, CPU.Architecture, CPU.CpuStatus, CPU.CurrentClockSpeed, CPU.MaxClockSpeed, CPU.L2CacheSize, idc)
        Dim p = Row("Processor", "Id_Computer = " & id)
        Assert.Equal({"AMD EPYC", "x86_64", "", "2 MiB (2 instances)"}, {p("Name"), p("Architecture"), p("CurrentClockSpeed"), p("L2CacheSize")})
        Dim VGA As Video = Run("ParselshwVGA", Sample("lshw-display.txt"), CStr(id))
        Assert.True(db.AddVideo(id, VGA.Name, Val(VGA.Ram), VGA.DriverVersion, VGA.DriverDate, idc))
        Assert.Equal("0", Row("Video", "Id_Computer = " & id)("Ram"))
    End Sub

    ' An invented server in the tools' layout (srv-*.txt, see the README): lshw with a memory node, hostnamectl, dmidecode's
    ' maker; the host name without the line feed that ends lshw's echoed command (also as the connected host); lscpu with clocks.
    <Fact>
    Public Sub ServerHardwareIsParsedAndStored()
        Dim hw = Sample("srv-lshw.txt") & Sample("srv-hostnamectl.txt") & Sample("srv-dmidecode.txt")
        Dim compu As Computer = Run("ParselshwComputer", hw, User, idc, "0.01:02:03")
        db.AddComputer(compu, New List(Of Antivirus), idc, New IATUser(0, User, "N/A", "N/A", "/home/" & User, 0, "True"))
        db.AddConnected(compu, idc)
        Dim pc = Row("Computer", "ComputerName = 'SRV-INV'")
        Assert.Equal({"Dell Inc.", "65536", "7XK2QH3"}, {pc("Manufacturer"), pc("PhysicalMemory"), pc("SerialNumber")})
        Assert.Equal("SRV-INV", Row("Connected", "Id > 0")("ComputerName"))
        Dim CPU As Processor = Run("Parselscpu", Sample("srv-lscpu.txt"), User)
        db.AddProcessor(pc("Id"), CPU.Id_Processor, CPU.Name, CPU.Availability, CPU.Architecture, CPU.CpuStatus, CPU.CurrentClockSpeed, CPU.MaxClockSpeed, CPU.L2CacheSize, idc)
        Dim p = Row("Processor", "Id_Computer = " & pc("Id"))
        Assert.Equal({"Intel Xeon Silver 4210 CPU @ 2.20GHz", "3200.0000", "3200.0000"}, {p("Name"), p("CurrentClockSpeed"), p("MaxClockSpeed")})
    End Sub

    ' df: the root file system and one more mount; devtmpfs/tmpfs, the header, the echoed command and the prompt are no disks.
    ' lshw -class disk lists no disk node for this VM's virtio disk.
    <Fact>
    Public Sub DisksAreParsedAndStored()
        For Each d As Disk In Run("ParseDisK", Sample("df.txt"), "1")
            db.AddDisk(1, d.Label, CDec(d.Size), CDec(d.Free), idc)
        Next
        Dim disks = Rows("SELECT Label, Size, Free FROM Disk ORDER BY Id")
        Assert.Equal(2, disks.Count)
        Assert.Equal({"/ - /dev/vda", "258020", "80479"}, disks(0).Values.ToArray())
        Assert.Equal("/mnt/sandboxing/model_tools_env/v1/python - model_tools_unavailable", disks(1)("Label"))
        Assert.Empty(CType(Run("ParsePhysicalDisk", Sample("lshw-disk.txt"), "1"), List(Of PhysicalDisk)))
        ' The block's disk command on lshw's layout of a 4 TB and a 1 TB disk (srv-lshw-disk.txt): sizes in GB, values as
        ' AddPhysicalDisk takes them. The second disk keeps the first one's serial, firmware and size (Module1 resets only the name).
        Dim lshw = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "data", "linux", "srv-lshw-disk.txt")
        For Each d As PhysicalDisk In Run("ParsePhysicalDisk", Local("lshw() { cat '" & lshw & "'; }; " & StringTable.GetString179()).Replace(vbLf, vbCrLf), "1")
            db.AddPhysicalDisk(1, "", d.FriendlyName.ToString(), d.MediaType.ToString(), d.SerialNumber.ToString(), d.FirmwareVersion.ToString(), d.Size.ToString(), idc)
        Next
        Dim phy = Rows("SELECT FriendlyName, MediaType, SerialNumber, FirmwareVersion, Size FROM PhysicalDisk ORDER BY Id")
        Assert.Equal({"QEMU HARDDISK", "HDD", "QM00005", "2.5+", "4000"}, phy(0).Values.ToArray())
        Assert.Equal({"Samsung SSD 870 EVO 1TB", "SSD"}, {phy(1)("FriendlyName"), phy(1)("MediaType")})
        Assert.Equal(2048.0, Run("ConvertToMB", "2G"))
        Assert.Equal(12.0, Run("ConvertToMB", "12MB"))
        Assert.Equal(0.0, Run("ConvertToMB", "-"))
    End Sub

    ' nmcli device show: eth0 and lo carry IPv4; ifb0/ifb1 carry none and are left out.
    <Fact>
    Public Sub NetworkIsParsedAndStored()
        For Each n As Network In Run("ParseNetwork", Sample("nmcli.txt"), "1")
            db.AddNetwork(1, n.Name, StringTable.GetString79(), StringTable.GetString55(), n.IPAddress, n.IPSubnet, n.DefaultIPGateway, n.DNS, n.MACAddress, idc)
        Next
        Dim nets = Rows("SELECT Name, IPAddress, IPSubnet, DefaultIPGateway, MACAddress FROM Network ORDER BY Id")
        Assert.Equal(2, nets.Count)
        Assert.Equal({"eth0", "192.0.2.2", "255.255.255.0", "192.0.2.1", "02:FC:00:00:00:01"}, nets(0).Values.ToArray())
        Assert.Equal({"lo", "127.0.0.1", "255.0.0.0", "--", "00:00:00:00:00:00"}, nets(1).Values.ToArray())
        Assert.Equal("0.0.0.0", Run("ConvertPrefixToSubnetMask", 0))
        Dim ex = Assert.Throws(Of TargetInvocationException)(Sub() Run("ConvertPrefixToSubnetMask", 33))
        Assert.IsType(Of ArgumentOutOfRangeException)(ex.InnerException)
    End Sub

    ' getent passwd: the users with a home under /home; chage's last change; the OS from hostnamectl's layout.
    <Fact>
    Public Sub OsAndUsersAreParsedAndStored()
        Dim users As List(Of IATUser) = Run("ParselshwUser", Sample("users.txt"), User)
        Assert.Equal({"cloudsdk", "itatscan"}, users.Select(Function(x) CStr(x.Username)).ToArray())
        Dim id = StoreComputer()
        Dim u = Row("USER_LOCAL", "Id_Computer = " & id)
        Assert.Equal("itatscan", u("User_Name"))
        Assert.Equal("1797552000", u("PasswordLastSet"))
        Dim pretty = Sample("os-release.txt").Split(ControlChars.Lf).First(Function(l) l.StartsWith("PRETTY_NAME=")).Split(""""c)(1)
        Dim os = Row("COMPUTER_OS", "Id_Computer = " & id)
        Assert.Equal(pretty, os("NameOS"))
        Assert.Equal("Linux 6.18.44-fc-v2836", os("VersionOS").Trim())
        ' hostnamectl without systemd answers an error: no OS values
        Assert.Equal("", CType(Run("ParselsOS", Sample("hostnamectl.txt"), User), IATOperatingSystem).NameOS)
    End Sub

    ' systemctl list-units: active and failed units kept (started True/False), inactive ones left out; ps: name and RSS.
    <Fact>
    Public Sub ServicesAndProcessesAreParsedAndStored()
        db.AddServices(1, Run("ParselsSystemD", Sample("systemctl-format.txt"), "1"), idc)
        Dim svc = Rows("SELECT Name, StartMode, Started FROM COMPUTER_SERVICE ORDER BY Id")
        Assert.Equal({"dbus.service", "NetworkManager.service", "snmpd.service"}, svc.Select(Function(r) r("Name")).ToArray())
        Assert.Equal({"True", "True", "False"}, svc.Select(Function(r) r("StartMode")).ToArray())
        Assert.Equal("D-Bus System Message Bus", svc(0)("Started"))
        Assert.Empty(CType(Run("ParselsSystemD", Sample("systemctl.txt"), "1"), List(Of Service)))
        ' AddProcess only returns its SQL: the block's processes reach the store through AddSoftwareAndProcessIfNotExists
        db.AddSoftwareAndProcessIfNotExists(idc, 1, New List(Of Software), Run("ParselsProcess", Sample("ps.txt"), "1"))
        Assert.Equal(8, Rows("SELECT * FROM Process WHERE Approved = 0").Count)
        Assert.Equal("13140", Row("Process", "Name = 'snmpd' AND Approved = 0")("Memory"))
        Assert.Equal("19264", Row("Process", "Name = 'slapd' AND Approved = 0")("Memory"))
    End Sub

    ' dpkg-query: name, version, architecture; names longer than 30 characters are skipped.
    <Fact>
    Public Sub PackagesAreParsedAndStored()
        Dim sw As List(Of Software) = Run("Parsedpkg", Sample("dpkg.txt"), User)
        db.AddSoftwareAndProcessIfNotExists(idc, 1, sw, New List(Of IATProcess))
        db.AddSoftwareIfNotExists(1, idc, sw, False, False)
        Dim names = Rows("SELECT Name FROM Software ORDER BY Id").Select(Function(r) r("Name")).ToArray()
        Assert.Equal({"dpkg", "lshw", "network-manager", "openssh-server", "sudo"}, names)
        Assert.Equal("1:9.2p1-2+deb12u10", Row("Software", "Name = 'openssh-server'")("Version"))
        Assert.Equal("1.21.22", Row("Software", "Name = 'dpkg'")("Version"))
        Assert.Equal(5, Rows("SELECT * FROM SoftwarePc WHERE Id_Computer = 1").Count)
    End Sub

    Private Shared Function Local(cmd As String) As String
        Dim psi As New ProcessStartInfo("/bin/sh", "-c """ & cmd & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim text = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text.Trim()
        End Using
    End Function

    ' The SSH path against stubs/ssh: keyboard-interactive login answered by HandleKeyEvent, the distribution from
    ' /etc/os-release, then the user list, df and dpkg-query through one shell read by ReadStream, as the block does; the parsed
    ' values match what this host reports.
    <Fact>
    Public Sub SshLoginReadsTheLocalHost()
        Module1.GetField("p", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, "Scan-2222-pw")
        Dim kb As New KeyboardInteractiveAuthenticationMethod(User)
        AddHandler kb.AuthenticationPrompt, CType([Delegate].CreateDelegate(GetType(EventHandler(Of Renci.SshNet.Common.AuthenticationPromptEventArgs)), Module1.GetMethod("HandleKeyEvent", BindingFlags.Static Or BindingFlags.NonPublic)), EventHandler(Of Renci.SshNet.Common.AuthenticationPromptEventArgs))
        Using client As New SshClient(New ConnectionInfo("127.0.0.1", 2222, User, kb))
            client.Connect()
            Using command = client.CreateCommand(StringTable.GetString160())
                Assert.Contains(StringTable.GetString115().ToLower(), command.Execute().ToLower())
            End Using
            Using shell = client.CreateShellStream(StringTable.GetString132(), 120, 100, 800, 600, 1024)
                shell.WriteLine(StringTable.GetString164())
                shell.WriteLine(StringTable.GetString165())
                Dim users As List(Of IATUser) = Run("ParselshwUser", Run("ReadStream", shell), User)
                Assert.Contains(User, users.Select(Function(x) CStr(x.Username)))
                shell.WriteLine(StringTable.GetString183())
                Dim disks As List(Of Disk) = Run("ParseDisK", Run("ReadStream", shell), "1")
                Dim root = disks.First(Function(d) CStr(d.Label).StartsWith("/ - "))
                Assert.Equal(Local("df -BM --output=size / | tail -1").TrimEnd("M"c), CStr(root.Size))
                shell.WriteLine(StringTable.GetString194())
                Dim sw As List(Of Software) = Run("Parsedpkg", Run("ReadStream", shell), User)
                For Each pkg In {"openssh-server", "dpkg"}
                    Assert.Equal(Local("dpkg-query -W -f='${Version}' " & pkg), sw.First(Function(x) x.NomeSoftware = pkg).VersioneSoftware)
                Next
            End Using
        End Using
    End Sub
End Class
