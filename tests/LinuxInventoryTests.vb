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
    Private Shared ReadOnly Module1 As Type = GetType(StringTable).Assembly.GetType("SMNP.Module1", True)
    Private Const User As String = "itatscan"
    Private ReadOnly db As Database
    Private ReadOnly idc As Integer = ManagementDate.DateTimeToEpoch(Now)

    Public Sub New()
        Dim dir = Path.Combine(Path.GetTempPath(), "linuxinv-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Database.TEST_SetDatabaseDirectory(dir)
        Database.TEST_ResetInstances()
        db = Database.GetInstance(False, Nothing)
        Module1.GetField("ActiveDatabase").SetValue(Nothing, db)
    End Sub

    Private Shared Function Run(name As String, ParamArray args() As Object) As Object
        Return Module1.GetMethod(name, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Nothing, args)
    End Function

    Private Shared Function Sample(file As String) As String
        Return IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "data", "linux", file))
    End Function

    Private Function Rows(sql As String) As List(Of Dictionary(Of String, String))
        Dim result As New List(Of Dictionary(Of String, String))
        Using r = db.QueryReaderStart(sql)
            While r.Read()
                Dim row As New Dictionary(Of String, String)
                For i = 0 To r.FieldCount - 1
                    row(r.GetName(i)) = r.GetValue(i).ToString()
                Next
                result.Add(row)
            End While
        End Using
        Return result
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

    <Fact>
    Public Sub Explore()
        Dim id = StoreComputer()
        Dim CPU As Processor = Run("Parselscpu", Sample("lscpu.txt"), User)
        db.AddProcessor(id, CPU.Id_Processor, CPU.Name, CPU.Availability, CPU.Architecture, CPU.CpuStatus, CPU.CurrentClockSpeed, CPU.MaxClockSpeed, CPU.L2CacheSize, idc)
        Dim VGA As Video = Run("ParselshwVGA", Sample("lshw-display.txt"), CStr(id))
        db.AddVideo(id, VGA.Name, Val(VGA.Ram), VGA.DriverVersion, VGA.DriverDate, idc)
        For Each d As Disk In Run("ParseDisK", Sample("df.txt"), CStr(id))
            db.AddDisk(id, d.Label, CDec(d.Size), CDec(d.Free), idc)
        Next
        db.AddServices(id, Run("ParselsSystemD", Sample("systemctl-format.txt"), CStr(id)), idc)
        Dim procs As List(Of IATProcess) = Run("ParselsProcess", Sample("ps.txt"), CStr(id))
        For Each p In procs
            db.AddProcess(id, p, idc)
        Next
        Dim sw As List(Of Software) = Run("Parsedpkg", Sample("dpkg.txt"), User)
        db.AddSoftwareAndProcessIfNotExists(idc, id, sw, procs)
        db.AddSoftwareIfNotExists(id, idc, sw, False, False)
        For Each n As Network In Run("ParseNetwork", Sample("nmcli.txt"), CStr(id))
            db.AddNetwork(id, n.Name, StringTable.GetString79(), StringTable.GetString55(), n.IPAddress, n.IPSubnet, n.DefaultIPGateway, n.DNS, n.MACAddress, idc)
        Next
        Dim log As New Text.StringBuilder
        For Each tb In {"Computer", "USER_LOCAL", "COMPUTER_OS", "Processor", "Video", "Disk", "COMPUTER_SERVICE", "Process", "Software", "SoftwarePc", "software_pc", "Network", "Connected"}
            For Each r In Rows("SELECT * FROM " & tb)
                log.AppendLine(tb & ": " & String.Join(" | ", r.Select(Function(kv) kv.Key & "=" & kv.Value)))
            Next
        Next
        File.WriteAllText("/tmp/s3explore.txt", log.ToString())
    End Sub
End Class
