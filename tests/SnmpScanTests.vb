Imports Xunit
Imports CommonLibrary
Imports CommonLibrary.ITAssetTool.DataType
Imports SnmpSharpNet

' SNMP scan of SMNP (Module1.ScanHostSmnp, PullMib*) against the test agent of stubs/snmp/start.sh (Debian snmpd on
' 127.0.0.1:16161; SNMP_AGENT_PORT sends Module1's port 161 there). Called behind the licence check, as the loop would.
Public Class SnmpScanTests
    Implements IDisposable
    Private Shared ReadOnly Module1 As Type = GetType(Localization.StringTable).Assembly.GetType("SMNP.Module1")
    Private Const Agent As String = "127.0.0.1"
    Private ReadOnly db As Database
    Private ReadOnly dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "snmpscan-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("SNMP_AGENT_PORT")) Then Environment.SetEnvironmentVariable("SNMP_AGENT_PORT", "16161")
        IO.Directory.CreateDirectory(dir)
        Database.TEST_SetDatabaseDirectory(dir)
        Database.TEST_ResetInstances()
        db = Database.GetInstance(False, Nothing)
        Module1.GetField("ActiveDatabase").SetValue(Nothing, db)
        Module1.GetField("ListOfMIB", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, New List(Of MIB))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Database.TEST_ResetInstances()
        IO.Directory.Delete(dir, True)
    End Sub

    Private Function Scan(community As String, version As SnmpVersion) As Boolean
        Return CBool(Module1.GetMethod("ScanHostSmnp").Invoke(Nothing, New Object() {Agent, community, version, New List(Of MIB)}))
    End Function

    ' The v3 credentials as the program keeps them: TabVar SNMPV3 rows <user>A / <user>P (GetSNMPAuth/GetSNMPPriv), values
    ' encrypted; the scan loop takes each row's Field less its last character as the user.
    Private Sub StoreV3User(user As String, auth As String, priv As String, Optional authPassword As String = "authpass123")
        Dim aes As New AES_Encryptor()
        db.AddTabVar("SNMPV3", user & "A", aes.AES_Encrypt("AUTH|" & user & "|" & auth & "|authPriv|" & authPassword, db.pippa))
        db.AddTabVar("SNMPV3", user & "P", aes.AES_Encrypt("PRIV|" & user & "|" & priv & "|authPriv|privpass123", db.pippa))
    End Sub

    Private Function Rows(sql As String) As List(Of Dictionary(Of String, String))
        Return ReadRows(db, sql)
    End Function

    Private Function Values() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        For Each r In Rows("SELECT OID, Value FROM Smnp_OidValue WHERE IP = '" & Agent & "'")
            result(r("OID")) = r("Value")
        Next
        Return result
    End Function

    ' The device row: the agent's system group (snmpd.conf.in), classified as a Linux host.
    Private Sub AssertAgentDevice()
        Dim devices = Rows("SELECT * FROM Smnp_Oid")
        Assert.Single(devices)
        Dim d = devices(0)
        Assert.Equal("1.3.6.1.4.1.8072.3.2.10", d("Id_device"))
        Assert.Equal("TESTAGENT", d("Name"))
        Assert.Equal("8072", d("OID"))
        Assert.StartsWith("Linux ", d("Description"))
        Assert.Equal("admin@example.test", d("Contact"))
        Assert.Equal("TestLab", d("Location"))
        Dim up As TimeSpan
        Assert.True(TimeSpan.TryParse(d("UpTime"), up), "UpTime: " & d("UpTime"))
        Assert.Equal("Linux", d("Type"))
        Assert.Equal("9", d("Ico"))
        Assert.Equal(Agent, d("IP"))
    End Sub

    <Fact>
    Public Sub V2cScanStoresDeviceAndValues()
        Assert.True(Scan("public", SnmpVersion.Ver2))
        AssertAgentDevice()
        Dim v = Values()
        ' memTotalReal (GETNEXT from 1.3.6.1.4.1.2021.4.5) is this machine's memory in kB
        Dim memTotal = IO.File.ReadLines("/proc/meminfo").First(Function(l) l.StartsWith("MemTotal:")).Split(" "c).First(Function(p) IsNumeric(p))
        Assert.Equal(memTotal, v("1.3.6.1.4.1.2021.4.5.0"))
        ' interface names (ifDescr rows that GETNEXT reaches) are this machine's
        Dim names = v.Where(Function(kv) kv.Key.StartsWith("1.3.6.1.2.1.2.2.1.2.")).Select(Function(kv) kv.Value).ToList()
        Assert.NotEmpty(names)
        Assert.All(names, Sub(n) Assert.True(IO.Directory.Exists("/sys/class/net/" & n), n))
    End Sub

    <Fact>
    Public Sub V3ScanStoresDeviceAndValues()
        StoreV3User("u_sha_aes", "SHA1", "AES")
        ' ScanTimer_Tick's user list (inline, behind the licence check): each SNMPV3 row's Field less its last character.
        Dim users = db.GetTabVar(Localization.StringTable.GetString148()).Select(Function(t) t.Field.Substring(0, t.Field.Length - 1)).Distinct()
        Assert.Equal({"u_sha_aes"}, users)
        Assert.True(Scan(users(0), SnmpVersion.Ver3))
        AssertAgentDevice()
        Dim v = Values()
        Assert.Equal("lo", v("1.3.6.1.2.1.2.2.1.2.1"))
        Assert.Equal("Physical memory", v("1.3.6.1.2.1.25.2.3.1.3.1"))
        Assert.DoesNotContain(v.Values, Function(x) x.StartsWith("NoSuch"))
    End Sub

    ' PullMibV3 picks the authentication and privacy provider from the stored AUTH|/PRIV| values.
    <Fact>
    Public Sub V3UsesTheStoredAlgorithms()
        Dim pull = Module1.GetMethod("PullMibV3", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        For Each u In {({"u_md5_des", "MD5", "DES"}), ({"u_sha256_aes256", "SHA256", "AES256"}), ({"u_sha384_aes256", "SHA384", "AES256"}),
                       ({"u_sha512_aes", "SHA512", "AES"}), ({"u_md5_aes256", "MD5", "AES256"})}
            StoreV3User(u(0), u(1), u(2))
            Dim dict = CType(pull.Invoke(Nothing, New Object() {New String() {"1.3.6.1.2.1.1.5.0"}, SnmpVersion.Ver3, Agent, u(0),
                                                                db.GetSNMPAuth(u(0)), db.GetSNMPPriv(u(0)), Nothing}), Dictionary(Of SnmpSharpNet.Oid, String))
            Assert.Equal("testagent", dict(New SnmpSharpNet.Oid("1.3.6.1.2.1.1.5.0")))
        Next
    End Sub

    ' Starts Debian snmpd on 127.0.0.1:port with the given configuration lines and points the scan at it.
    Private Function StartOwnAgent(port As Integer, config As String) As Process
        Dim conf = IO.Path.Combine(dir, "snmpd.conf")
        IO.Directory.CreateDirectory(IO.Path.Combine(dir, "persist"))
        IO.File.WriteAllText(conf, "[snmp] persistentDir " & dir & "/persist" & vbLf & "agentaddress udp:127.0.0.1:" & port & vbLf & config)
        Dim snmpd = Process.Start(New ProcessStartInfo("/usr/sbin/snmpd", "-f -Lf " & dir & "/snmpd.log -C -c " & conf) With {.UseShellExecute = False})
        Environment.SetEnvironmentVariable("SNMP_AGENT_PORT", CStr(port))
        Threading.Thread.Sleep(1500)
        Return snmpd
    End Function

    ' Stops that agent and points the scan back at the shared one.
    Private Sub StopOwnAgent(snmpd As Process)
        Environment.SetEnvironmentVariable("SNMP_AGENT_PORT", "16161")
        snmpd.Kill()
        snmpd.WaitForExit()
    End Sub

    ' An agent of its own (Debian snmpd on 127.0.0.1:16263, own community and v3 user) whose second interface has the
    ' MAC address AE:61:5F:D1:92:90, bytes that are no text. A v1 scan stores the values after the system group (as v2c
    ' does); the MAC comes as its bytes in hex both over v1 (SnmpSharpNet's AsnType) and over v3 (SharpSnmpLib's OctetString).
    <Fact>
    Public Sub V1ScanAndBinaryValuesOfAnAgentOfItsOwn()
        Dim snmpd = StartOwnAgent(16263, "rocommunity own-c0mm 127.0.0.1" & vbLf & "sysName ownagent" & vbLf & "createUser ownuser SHA ""ownauth123"" AES ""privpass123""" & vbLf &
            "rouser ownuser priv" & vbLf & "override .1.3.6.1.2.1.2.2.1.6.2 octet_str 0xAE615FD19290" & vbLf)
        Try
            Assert.True(Scan("own-c0mm", SnmpVersion.Ver1))
            Assert.Equal("OWNAGENT", Rows("SELECT Name FROM Smnp_Oid").Single()("Name"))
            Dim v = Values()
            Assert.True(v.ContainsKey("1.3.6.1.4.1.2021.4.5.0"))
            Assert.Equal("AE 61 5F D1 92 90", v("1.3.6.1.2.1.2.2.1.6.2"))
            StoreV3User("ownuser", "SHA1", "AES", "ownauth123")
            Dim oid = "1.3.6.1.2.1.2.2.1.6.2"
            Dim dict = CType(Module1.GetMethod("PullMibV3", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing,
                New Object() {New String() {oid}, SnmpVersion.Ver3, Agent, "ownuser", db.GetSNMPAuth("ownuser"), db.GetSNMPPriv("ownuser"), Nothing}), Dictionary(Of SnmpSharpNet.Oid, String))
            Assert.Equal("AE 61 5F D1 92 90", dict(New SnmpSharpNet.Oid(oid)))
        Finally
            StopOwnAgent(snmpd)
        End Try
    End Sub

    ' An agent of its own that drops every SNMPv3 packet (127.0.0.1:16264, disableSNMPv3): the v2c scan asks nothing over v3.
    <Fact>
    Public Sub V2cScanOfAnAgentWithoutV3()
        Dim snmpd = StartOwnAgent(16264, "[snmp] disableSNMPv3 yes" & vbLf & "rocommunity v2-only 127.0.0.1" & vbLf & "sysName v2agent" & vbLf)
        Try
            Assert.True(Scan("v2-only", SnmpVersion.Ver2))
            Assert.Equal("V2AGENT", Rows("SELECT Name FROM Smnp_Oid").Single()("Name"))
        Finally
            StopOwnAgent(snmpd)
        End Try
    End Sub

    ' The scan loop's range helper: an address converts to its number; a malformed one throws instead of giving 0.
    <Fact>
    Public Sub RangeAddressConvertsOrThrows()
        Dim toInt = Module1.GetMethod("ToInt", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Assert.Equal(167772165L, toInt.Invoke(Nothing, New Object() {"10.0.0.5"}))
        Dim ex = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() toInt.Invoke(Nothing, New Object() {"10.0.0.300"}))
        Assert.IsType(Of FormatException)(ex.InnerException)
    End Sub

    ' A wrong v2c community (the agent stays silent until the code's 60 s timeout) or a wrong v3 authentication
    ' password (the agent reports a wrong digest): no answer, nothing stored.
    <Fact>
    Public Sub WrongCredentialsStoreNothing()
        Assert.False(Scan("not-public", SnmpVersion.Ver2))
        StoreV3User("u_sha_aes", "SHA1", "AES", "wrongpass123")
        Assert.False(Scan("u_sha_aes", SnmpVersion.Ver3))
        Assert.Empty(Rows("SELECT * FROM Smnp_Oid"))
        Assert.Empty(Rows("SELECT * FROM Smnp_OidValue"))
    End Sub
End Class
