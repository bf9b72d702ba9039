Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports CommonLibrary
Imports CommonLibrary.ITAssetTool.DataType
Imports Localization
Imports Xunit

' SMNP's start (Module1.Main) and the licence rules of Module1.VerificaKey. Module1 is Friend in
' SMNP.exe, so it is reached by reflection. The licence stand-in (stubs/licence, port 18099) must run.
Public Class SmnpStartTests
    Private Shared ReadOnly Module1 As Type = GetType(StringTable).Assembly.GetType("SMNP.Module1", True)
    Private Const StandIn As String = "http://127.0.0.1:18099/check?mail="

    ' A fresh store folder; both shared instances (Database's and DatabasePassword's) forgotten, as in a new process.
    Private Shared Function UseStore(Optional dir As String = Nothing) As String
        If dir Is Nothing Then
            dir = Path.Combine(Path.GetTempPath(), "smnp-start-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
        End If
        Database.TEST_SetDatabaseDirectory(dir)
        Database.TEST_ResetInstances()
        GetType(DatabasePassword).GetField("instance_", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, Nothing)
        Return dir
    End Function

    ' Removes the temp folder (the left Main threads only sleep).
    Private Shared Sub Forget(dir As String)
        Try
            Directory.Delete(dir, True)
        Catch ex As IOException
        End Try
    End Sub

    Private Shared Function Count(text As String, part As String) As Integer
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    ' Runs Module1.Main on a background thread with the console captured, until Main has reported the
    ' refusal twice (its own check, then the loop's); Main then sleeps an hour, and the thread is left so.
    Private Shared Function StartMain() As String
        Dim out As New StringWriter()
        Dim old = Console.Out
        Console.SetOut(TextWriter.Synchronized(out))
        Try
            Dim main As New Thread(Sub() Module1.GetMethod("Main").Invoke(Nothing, Nothing)) With {.IsBackground = True}
            main.Start()
            Dim until = Now.AddSeconds(90)
            While Count(out.ToString(), StringTable.GetString16()) < 2 AndAlso main.IsAlive AndAlso Now < until
                Thread.Sleep(50)
            End While
        Finally
            Console.SetOut(old)
        End Try
        Return out.ToString()
    End Function

    Private Shared Function Field(name As String) As Object
        Return Module1.GetField(name, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(Nothing)
    End Function

    Private Shared Function VerificaKey(noInternetChk As Boolean) As Boolean
        Return CBool(Module1.GetMethod("VerificaKey").Invoke(Nothing, New Object() {"", noInternetChk}))
    End Function

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    <Fact>
    Public Sub Start_CreatesStore_SecondStartReadsAndAppliesIt_ReportsRefusal()
        Environment.SetEnvironmentVariable("LICENCE_URL", StandIn)
        Dim dir = UseStore()
        Try
            Dim first = StartMain()
            Assert.True(File.Exists(Path.Combine(dir, "AssetTool.db")))
            Assert.Contains(AppStrings.DbCreatedLog, first)
            Assert.Equal(2, Count(first, StringTable.GetString16()))
            Assert.Equal("LOG_INFO", CStr(CType(Field("config"), IATConfig).ErrorLevel))
            ' Module1 decrypts what Database encrypted (config KEY, credentials): both derive one key.
            Assert.Equal(Database.GetInstance(False, Nothing).pippa, CStr(Field("pippa")))

            Using con As New System.Data.SQLite.SQLiteConnection("Data Source=" & Path.Combine(dir, "AssetTool.db"))
                con.Open()
                Using cmd = con.CreateCommand()
                    cmd.CommandText = "UPDATE Config SET ErrorLevel = @level, Pooling_minutes = @minutes"
                    cmd.Parameters.AddWithValue("@level", "LOG_ERR")
                    cmd.Parameters.AddWithValue("@minutes", "15")
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            UseStore(dir)
            Dim second = StartMain()
            Assert.DoesNotContain(AppStrings.DbCreatedLog, second)
            Assert.Equal(2, Count(second, StringTable.GetString16()))
            Dim config = CType(Field("config"), IATConfig)
            Assert.Equal("LOG_ERR", CStr(config.ErrorLevel))
            Assert.Equal("15", CStr(config.Pooling_minutes))
            ' The stored level is applied: a warning is below LOG_ERR and is not written.
            Dim probe As New StringWriter()
            Dim old = Console.Out
            Console.SetOut(probe)
            Logger.Log(Logger.ErrorLevel.LOG_WARNING, "probe")
            Console.SetOut(old)
            Assert.Equal("", probe.ToString())
        Finally
            Logger.SetLogLevel("LOG_INFO")
            Forget(dir)
        End Try
    End Sub

    <Fact>
    Public Sub VerificaKey_StandInsNumericAnswer_IsRefused_EvenWhereUnreachableWouldPass()
        Environment.SetEnvironmentVariable("LICENCE_URL", StandIn)
        Assert.False(VerificaKey(False))
        Assert.False(VerificaKey(True))
    End Sub

    <Fact>
    Public Sub VerificaKey_UnreachableServer_RefusedInTheLoop_PassesOnlyWithNoInternetChk()
        Environment.SetEnvironmentVariable("LICENCE_URL", "http://127.0.0.1:" & FreePort() & "/check?mail=")
        Dim dir = UseStore()
        ' Main's first step: the store that VerificaKey reads the config from when the server is unreachable.
        Module1.GetField("dbpw", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, DatabasePassword.GetInstance())
        Try
            Assert.False(VerificaKey(False))
            Assert.Equal("60", CStr(CType(Field("config"), IATConfig).Pooling_minutes))
            Assert.True(VerificaKey(True))
        Finally
            Environment.SetEnvironmentVariable("LICENCE_URL", StandIn)
            Forget(dir)
        End Try
    End Sub

    ' The date-line rule, answered by a server made inside this test that refuses like the stand-in:
    ' an expired date or "null" is no licence.
    <Fact>
    Public Sub VerificaKey_DateLine_ExpiredOrNullIsRefused()
        Dim port = FreePort()
        Dim answers As String() = {Now.AddYears(-1).ToString("yyyy-MM-dd"), Now.AddDays(-1).ToString("yyyy-MM-dd"), "null"}
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim server = Task.Run(Sub()
                                        For Each answer In answers
                                            Dim ctx = listener.GetContext()
                                            Dim body = Text.Encoding.UTF8.GetBytes(answer & vbLf)
                                            ctx.Response.ContentLength64 = body.Length
                                            ctx.Response.OutputStream.Write(body, 0, body.Length)
                                            ctx.Response.Close()
                                        Next
                                    End Sub)
        Environment.SetEnvironmentVariable("LICENCE_URL", "http://127.0.0.1:" & port & "/check?mail=")
        Try
            Assert.False(VerificaKey(False))
            Assert.False(VerificaKey(False))
            Assert.False(VerificaKey(False))
            server.Wait(5000)
        Finally
            listener.Close()
            Environment.SetEnvironmentVariable("LICENCE_URL", StandIn)
        End Try
    End Sub

End Class
