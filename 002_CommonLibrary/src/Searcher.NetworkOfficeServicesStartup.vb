Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Diagnostics.Eventing.Reader
Imports System.Management
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.ServiceProcess
Imports CommonLibrary.ITAssetTool.DataType
Imports Microsoft.Win32

Partial Public Class Searcher
    Implements IDisposable

    ''' <summary>
    ''' Returns, as an untyped Object, a List(Of Network) with one entry per
    ''' Win32_NetworkAdapterConfiguration instance on the host. It connects through the scripting
    ''' WMI locator and keeps one IPv4 address, mask and gateway per adapter.
    ''' </summary>
    Shared Function GetNetwork_New(Optional host As String = "", Optional user As String = "", Optional password As String = "", Optional dominio As String = "")

        Dim locator As Object = CreateObject("WbemScripting.SWbemLocator")

        Dim objetos As New List(Of CommonLibrary.ITAssetTool.DataType.Network)
        ' The comparison ignores case but only matches the exact short host name. When it matches,
        ' the credentials are blanked because WMI rejects user credentials on a local connection.
        ' Other names for the local machine keep their credentials.
        If System.Net.Dns.GetHostName.ToUpper = host.ToUpper Then
            user = ""
            password = ""
        End If
        ' With no user, the connection uses the caller's own identity. Otherwise the domain is
        ' passed as an NTLMDOMAIN authority string.
        Dim computador = If(user = "", locator.ConnectServer(host), locator.ConnectServer(host, (""), user, password, "", "NTLMDOMAIN:" & dominio))
        Dim meu_pcwmi = computador.ExecQuery("Select * from Win32_NetworkAdapterConfiguration")
        For Each NetObj In meu_pcwmi
            ' Any exception while reading one adapter is swallowed, so that adapter is simply left
            ' out. An adapter with no IP configuration has null address arrays, and enumerating
            ' them throws here. A null gateway or DNS list (none set) leaves that text empty.
            Try
                Dim ip As String = ""
                Dim mascara As String = ""
                Dim gw As String = ""
                Dim dns As String = ""
                For Each v In NetObj.IPaddress
                    If v.ToString.Contains(".") Then
                        ip = v
                        Exit For
                    End If
                Next
                For Each w As Object In NetObj.IPSubnet
                    If w.ToString.Contains(".") Then
                        mascara = w
                        Exit For
                    End If
                Next
                If IsArray(NetObj.DefaultIPgateway) Then
                    For Each x As Object In NetObj.DefaultIPgateway
                        If x.ToString.Contains(".") Then
                            gw = x
                            Exit For
                        End If
                    Next
                End If
                If IsArray(NetObj.DNSServerSearchOrder) Then
                    For Each y As Object In NetObj.DNSServerSearchOrder
                        If dns.Length = 0 Then
                            dns = y

                        Else
                            dns = dns & ";" & y
                        End If

                    Next
                End If

                Dim net = New Network(NetObj.ServiceName, NetObj.MACAddress, NetObj.Description, ip, mascara, gw, dns, NetObj.DHCPEnabled)
                objetos.Add(net)
            Catch ex As Exception
            End Try

        Next

        Return objetos
    End Function

    ''' <summary>
    ''' Reads the default value of Word.Application\CurVer under HKEY_CLASSES_ROOT, either locally
    ''' or from a remote registry. It returns an empty string when the key is absent or the remote
    ''' read fails.
    ''' </summary>
    Shared Function GetOfficeVersionNew(Optional host As String = "", Optional user As String = "", Optional password As String = "", Optional dominio As String = "")
        Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim OfficeVersion As String = ""
        ' A local read returns the raw CurVer value without the name mapping that the remote
        ' branch applies.
        If host.Length = 0 Then
            rk = rk.OpenSubKey("Word.Application" + "\CurVer", False)
            If rk IsNot Nothing Then
                OfficeVersion = rk.GetValue("")
            End If

        Else

            Dim locator As Object = CreateObject("WbemScripting.SWbemLocator")
            Dim _userName = user
            Dim _userPassword = password
            If System.Net.Dns.GetHostName.ToUpper = host.ToUpper Then
                user = ""
                password = ""
            End If
            Dim meucomputador = If(user = "", locator.ConnectServer(host), locator.ConnectServer(host, (""), user, password, "", "NTLMDOMAIN:" & dominio))

            ' The original user and password are saved before any blanking and used here. Registry
            ' access to the remote host runs under this logon token rather than the WMI
            ' connection. When the logon fails (no or wrong credentials) the read runs under the
            ' caller's own identity, as the WMI connection does without credentials.
            Dim adminToken As IntPtr = New IntPtr(0)
            Dim logon As Boolean = LogonUser(_userName, dominio, _userPassword, 9, 3, adminToken)
            ' Impersonation lasts only for the Using block. The thread reverts to its own identity
            ' when the block ends, and the logon token is then closed.
            Using impersonationContext = If(logon, New WindowsIdentity(adminToken), WindowsIdentity.GetCurrent).Impersonate
                Try
                    ' Uses the 32-bit view of the remote HKEY_CLASSES_ROOT.
                    Using Key As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.ClassesRoot, host, RegistryView.Registry32).OpenSubKey("Word.Application" + "\CurVer", False)
                        If Key IsNot Nothing Then
                            OfficeVersion = Key.GetValue("")
                            ' The checks run in sequence, so the last matching Contains wins. A
                            ' value matching none of them, such as "Word.Application.16", is
                            ' returned unchanged.
                            If OfficeVersion.Contains("Word.Application.5") Then
                                OfficeVersion = "Office 95"
                            End If
                            If OfficeVersion.Contains("Word.Application.6") Then
                                OfficeVersion = "Office 97"
                            End If
                            If OfficeVersion.Contains("Word.Application.8") Then
                                OfficeVersion = "Office 2000"
                            End If
                            If OfficeVersion.Contains("Word.Application.9") Then
                                OfficeVersion = "Office XP"
                            End If
                            If OfficeVersion.Contains("Word.Application.11") Then
                                OfficeVersion = "Office 2003"
                            End If
                        End If
                    End Using
                Catch ex As Exception
                End Try
            End Using
            CloseHandle(adminToken)
        End If

        Return OfficeVersion
    End Function
    ''' <summary>
    ''' Lists every Win32_Service on the local machine only. It uses the managed WMI searcher with
    ''' no host or credentials.
    ''' </summary>
    Shared Function GeServices()


        Dim servicos As New List(Of CommonLibrary.ITAssetTool.DataType.Service)

        Dim pesquisaservicos As New ManagementObjectSearcher("select * from Win32_Service")
        ' One timestamp is taken before the loop, so all services in a single call share it.
        Dim fim As DateTime = DateTime.Now
        For Each servico As ManagementObject In pesquisaservicos.Get()
            Dim name As Object = servico("Name")
            Dim Display As Object = servico("DisplayName")
            Dim pathName As Object = servico("PathName")
            Dim StartMode As Object = servico("StartMode")
            Dim State As Object = servico("State")
            Try

                ' The WMI values are passed as raw Objects. If building a Service fails, that
                ' service is skipped and only a blank line is written to the console.
                Dim srv As New CommonLibrary.ITAssetTool.DataType.Service(1, name, Display, pathName, StartMode, State, fim)
                servicos.Add(srv)
            Catch hx As Exception
                Console.WriteLine("")
            End Try
        Next
        Return servicos
    End Function
    ''' <summary>
    ''' Queries Win32_DesktopMonitor on the local machine, converts three properties with
    ''' BytesToString and builds Display objects from them.
    ''' </summary>
    Shared Function GetDisplay()
        Dim resolution As String = ""
        Dim orientation As String = ""
        Dim verticalRefreshRate As String = ""
        Dim displayDevice As Display = Nothing
        Dim displaysList As New List(Of Display)
        Dim Name = "."
        ' The "." in the moniker selects the local computer.
        Dim obj2 = GetObject(("winmgmts:\\" & Name & "\root\CIMV2"), Nothing)
        Dim objs = obj2.ExecQuery("Select * from Win32_DesktopMonitor")
        For Each mo In objs
            Try
                resolution = BytesToString(mo.ScreenWidth)
                orientation = BytesToString(mo.DisplayType)
                verticalRefreshRate = BytesToString(mo.MonitorType)
                displayDevice = New Display(Nothing, verticalRefreshRate, orientation, resolution, Nothing, Nothing, DateTime.Now)

                ' Only displays whose Name is not Nothing are returned. Any exception for a
                ' monitor drops that monitor.
                If (displayDevice.Name <> Nothing) Then
                    displaysList.Add(displayDevice)
                End If
            Catch ex As Exception

            End Try

        Next

        Return displaysList
    End Function

    ''' <summary>
    ''' Combines two sources of startup programs for a host: WMI Win32_StartupCommand entries, then
    ''' values of the HKLM Run key read through the remote registry under a logon token. The
    ''' caller's user name is recorded on every entry, or an empty string when the host is the local
    ''' machine.
    ''' </summary>
    Shared Function GetStartup_new(Host As String, user As String, password As String, dominio As String)

        Dim _userName As String = user
        Dim _userPassword As String = password
        Dim locator As Object = CreateObject("WbemScripting.SWbemLocator")
        If System.Net.Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = ""
            password = ""
        End If
        Dim computador = If(user = "", locator.ConnectServer(Host), locator.ConnectServer(Host, (""), user, password, "", "NTLMDOMAIN:" & dominio))
        ' A failure to build one startup entry drops only that entry.
        Dim meu_pcwmi = computador.ExecQuery("Select * from Win32_StartupCommand")
        Dim Start As Startup = Nothing
        Dim startupList As New List(Of Startup)
        For Each objItem As Object In meu_pcwmi
            Try

                Dim s As String = objItem.Description
                Dim a As String = objItem.Caption
                Dim b As String = objItem.Command
                Dim id As String = objItem.SettingId
                Dim u As String = objItem.User
                Dim l As String = objItem.Location
                ' The user recorded here is the caller-supplied user, not the owning user reported
                ' by WMI.
                Start = New Startup(Nothing, id, s, l, a, b, user, DateTime.Now)
                If Start.Name IsNot Nothing Then
                    startupList.Add(Start)
                End If
            Catch ex As Exception
            End Try

        Next
        ' Repeats the local-host blanking and reconnects before the registry phase. The logon
        ' below still uses the saved, unblanked credentials.
        If System.Net.Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = ""
            password = ""
        End If
        computador = If(user = "", locator.ConnectServer(Host), locator.ConnectServer(Host, (""), user, password, "", "NTLMDOMAIN:" & dominio))

        ' When the logon fails (no or wrong credentials) the registry is read under the caller's
        ' own identity, as the WMI connection does without credentials.
        Dim adminToken As IntPtr = New IntPtr(0)
        Dim logon As Boolean = LogonUser(_userName, dominio, _userPassword, 9, 3, adminToken)
        Using impersonationContext = If(logon, New WindowsIdentity(adminToken), WindowsIdentity.GetCurrent).Impersonate
            Try
                ' Reads the 64-bit view of the remote HKEY_LOCAL_MACHINE.
                Dim RegistryMachine = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Host, RegistryView.Registry64)
                Dim Registry = "Software\Microsoft\Windows\CurrentVersion\Run"

                ' If the Run key cannot be opened, the exception is caught and only the WMI
                ' entries are returned. The same happens if the remote registry is unreachable.
                Using it = RegistryMachine.OpenSubKey(Registry)
                    Dim RegKeys = it.GetValueNames
                    For Each v In RegKeys
                        Dim name = v
                        Dim command As String = it.GetValue(v)
                        Dim l = "HKEY LOCAL MACHINE"
                        Dim id = v
                        ' Each value name is used as the setting id, the name and the caption,
                        ' in the order of the WMI rows above. The value data is the command and
                        ' the hive text the location.
                        Start = New Startup(Nothing, v, name, l, id, command, user, DateTime.Now)
                        If Start.Name IsNot Nothing Then
                            startupList.Add(Start)
                        End If
                    Next
                End Using

            Catch ex As Exception
            End Try
        End Using
        CloseHandle(adminToken)
        Return startupList
    End Function
    ''' <summary>
    ''' Local counterpart of GetStartup_new, with no credentials or impersonation. It reads WMI
    ''' startup commands, then the HKLM Run key values.
    ''' </summary>
    Shared Function GetStartup()

        Dim startupList As New List(Of Startup)

        Dim pesquisa As New ManagementObjectSearcher("Select * from Win32_StartupCommand")
        ' All WMI startup rows from this call share this single timestamp. Registry rows instead
        ' take DateTime.Now as each one is built.
        Dim fim As DateTime = DateTime.Now
        For Each objItem As ManagementObject In pesquisa.Get()
            Dim Description As String = objItem("Description")
            Dim Caption As String = objItem("Caption")
            Dim Command As String = objItem("Command")
            Dim SettingId As String = objItem("SettingId")
            Dim User As String = objItem("User")
            Dim Location As String = objItem("Location")
            Try
                ' Unlike the registry rows below, WMI rows are added without a Name check.
                Dim startup = New Startup(1, SettingId, Description, Location, Caption, Command, User, fim)
                startupList.Add(startup)
            Catch hx As Exception
                Console.WriteLine("")
            End Try
        Next

        ' Opens the local HKEY_LOCAL_MACHINE in its 64-bit view, so the 64-bit Run key is read
        ' even from a 32-bit process.
        Dim RegistryMachine = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
        Dim Registry = "Software\Microsoft\Windows\CurrentVersion\Run"
        Try
            Dim Start As Startup = Nothing
            Using it = RegistryMachine.OpenSubKey(Registry)
                Dim RegKeys = it.GetValueNames
                For Each v In RegKeys
                    Dim name = v
                    Dim command As String = it.GetValue(v)
                    Dim l = "HKEY LOCAL MACHINE"
                    Dim id = v
                    ' Registry entries get an empty user because the HKLM Run key is not tied to
                    ' any one account. Caption, command and location follow the WMI rows' order.
                    Start = New Startup(Nothing, v, name, l, id, command, "", DateTime.Now)
                    If Start.Name IsNot Nothing Then
                        startupList.Add(Start)
                    End If
                Next
            End Using

        Catch ex As Exception
        End Try
        ' Errors in the registry phase are swallowed, so the list may contain only the WMI
        ' entries.
        Return startupList
    End Function

End Class
