Imports System.Diagnostics
Imports System.Management
Imports System.Security.Principal
Imports System.Threading
Imports CommonLibrary.ITAssetTool.DataType
Imports Microsoft.Win32

Partial Public Class Searcher
    Implements IDisposable

#Region "NETWORK"
    ''' <summary>
    ''' Builds one Network entry per adapter returned by the MSO.Network query. Any exception while
    ''' reading an adapter skips only that adapter, so the list holds just the adapters whose fields
    ''' could all be read.
    ''' </summary>
    Public Shared Function GetNetwork()
        Dim networks As New List(Of ITAssetTool.DataType.Network)()
        Dim networkNew As ITAssetTool.DataType.Network

        Dim sGateway As String
        Dim sSubnet As String
        Dim sIPAddress As String
        Dim sDnsServers As String

        Dim moSearch As ManagementObjectSearcher = _
                  New ManagementObjectSearcher(MSO.Network)
        Dim moReturn As ManagementObjectCollection = moSearch.Get()
        Dim mo As ManagementObject
        Dim statusnow As DateTime = DateTime.Now
        For Each mo In moReturn
            ' An adapter whose address or subnet property is Nothing throws when the For Each reads
            ' it. The empty Catch then drops that adapter silently. A gateway or DNS property that
            ' is Nothing (none set) leaves its string empty.
            Try
                sGateway = "" : sSubnet = "" : sIPAddress = "" : sDnsServers = ""

                ' The first address containing NET.ipv4 is kept, and the rest of the array is
                ' ignored. If none matches, sIPAddress stays empty.
                For Each str As Object In CType(mo(MSO.Network_IPAddress), Array)
                    If str.ToString.Contains(NET.ipv4) Then
                        sIPAddress = str
                        Exit For
                    End If
                Next

                ' sGateway holds the first default gateway that contains NET.ipv4. It is passed to the
                ' constructor in the gateway position.
                If IsArray(mo(MSO.Network_DefaultIPGateway)) Then
                    For Each str As Object In CType(mo(MSO.Network_DefaultIPGateway), Array)
                        If str.ToString.Contains(NET.ipv4) Then
                            sGateway = str
                            Exit For
                        End If
                    Next
                End If

                ' In the same way, sSubnet holds the first subnet entry that contains
                ' NET.ipv4.
                For Each str As Object In CType(mo(MSO.Network_IPSubnet), Array)
                    If str.ToString.Contains(NET.ipv4) Then
                        sSubnet = str
                        Exit For
                    End If
                Next

                Dim s As Object
                ' sDnsServers collects every DNS server in search order, joined by
                ' DELIMETER_NETWORK. For servers a and b it becomes "a" & DELIMETER_NETWORK & "b".
                ' With no servers it stays empty.
                If IsArray(mo(MSO.Network_DNSServerSearchOrder)) Then
                    For Each s In CType(mo(MSO.Network_DNSServerSearchOrder), Array)
                        If sDnsServers.Length = 0 Then
                            sDnsServers = s
                        Else
                            sDnsServers = sDnsServers & DELIMETER_NETWORK & s
                        End If
                    Next
                End If


                ' Caption, description, MAC and DHCP flag come straight from the WMI object. The
                ' other four values are the strings built above.
                networkNew = New ITAssetTool.DataType.Network(mo.Item(MSO.Network_Caption),
                                                  mo.Item(MSO.Network_Description),
                                                  mo.Item(MSO.Network_MacAddress),
                                                  sIPAddress,
                                                  sGateway,
                                                  sSubnet,
                                                  sDnsServers,
                                                  mo.Item(MSO.Network_IPAddress_DHCP))


                networks.Add(networkNew)

            Catch ex As Exception
            End Try
        Next
        Return networks
    End Function
#End Region

    ''' <summary>
    ''' Returns the resolution of the local video controller as height, DELIMETER_MONITOR_LAYOUT,
    ''' width. It returns an empty string when no mode qualifies.
    ''' </summary>
    Public Shared Function GetResolution()
        Dim resolution As String
        resolution = ""
        Dim pageWidth As Object
        Dim pageHeight As Object
        ' ConnectServer with no arguments connects to the local machine's default WMI namespace.
        Dim locator = CreateObject("WbemScripting.SWbemLocator")
        Dim wmiServices As Object = locator.ConnectServer

        ' Every supported mode is visited and each qualifying one overwrites the result. The last
        ' mode in query order is therefore the one returned, not necessarily the largest.
        For Each monitor As Object In wmiServices.ExecQuery("Select * from CIM_VideoControllerResolution")

            Try
                pageWidth = monitor.HorizontalResolution
                pageHeight = monitor.VerticalResolution
                ' Both values must have at least three digits, so 1920 by 1080 is kept while a
                ' value such as 80 is skipped.
                If pageWidth.ToString.Length > 2 And pageHeight.ToString.Length > 2 Then

                    resolution = (pageHeight & DELIMETER_MONITOR_LAYOUT & pageWidth)
                End If

            Catch ex As Exception
            End Try
        Next
        Return resolution
    End Function

    ''' <summary>
    ''' Reads the default value of the registryclassroot key under HKEY_CLASSES_ROOT and maps it to
    ''' a CST_OFFICE label. If the key is missing, rk is Nothing and the exception is swallowed, so
    ''' the result is "".
    ''' </summary>
    Public Shared Function GetOfficeVersion()
        Dim _office As String = ""
        Using rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(registryclassroot, False)
            Try
                _office = rk.GetValue("")
                ' The checks run in order and later matches overwrite earlier ones. A value
                ' containing several markers ends with the label of the last one matched. A value
                ' matching none is returned unchanged.
                If _office.Contains(OFFICE97) Then _office = CST_OFFICE97
                If _office.Contains(OFFICE2000) Then _office = CST_OFFICE2000
                If _office.Contains(OFFICE2003) Then _office = CST_OFFICE2003
                If _office.Contains(OFFICE2007) Then _office = CST_OFFICE2007
                If _office.Contains(OFFICE2010) Then _office = CST_OFFICE2010
            Catch ex As Exception

            End Try
        End Using
        Return _office.ToString
    End Function

    ''' <summary>
    ''' Queries the operating system on Host, locally or remotely with domain credentials. It builds
    ''' a single IATOperatingSystem from the last OS instance returned.
    ''' </summary>
    Public Shared Function GetOperatingSystem_New(Host As String, user As String, password As String, dominio As String, key As String)

        Dim osFromWmi As ITAssetTool.DataType.IATOperatingSystem
        Dim locator = CreateObject("WbemScripting.SWbemLocator")
        ' The host name is compared case-insensitively with the local name. For the local machine
        ' the credentials are cleared, because the connection is then made without them.
        If System.Net.Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = "" : password = ""
        End If

        Dim wmiServices As Object
        If user = "" Then
            wmiServices = locator.ConnectServer(Host)
        Else
            wmiServices = locator.ConnectServer(Host, "root\cimv2", user, password, vbEmpty, NET.microsoft + dominio)
        End If


        Dim results As Object

        ' A failed first query is retried once after one second. A second failure propagates to
        ' the caller.
        Try
            results = wmiServices.ExecQuery(MSO.OperatingSystem)
        Catch ex As Exception
            System.Threading.Thread.Sleep(1000)
            results = wmiServices.ExecQuery(MSO.OperatingSystem)
        End Try

        osFromWmi = Nothing
        Dim os_caption As String = ""
        Dim os_version As String = ""
        Dim os_servicepack As String = ""
        Dim key_architecture As String = ""
        Dim key_edition As String = ""
        Dim key_serialnumber As String = ""
        ' With several instances, the values of the last one are the ones used after the loop.
        For Each os As Object In results
            os_caption = os.Caption
            os_caption = os_caption.ToString.Split("|")(0)
            os_version = Trim(os.Version.ToString)
            os_servicepack = Trim(os.CSDVersion.ToString.ToUpper)
            Try
                key_architecture = Trim(os.OSArchitecture)
            Catch ex As Exception
                key_architecture = CST_SERVER_NOT_FOUND
            End Try

            ' The major version decides whether edition and serial are read from the registry.
            ' "10.0.19045" gives 10 and reads them. "6.1.7601" gives 6, so key_edition and
            ' key_serialnumber stay empty.
            If CDbl(os_version.ToString.Split(".")(0)) >= 10 Then
                Dim key_Registered As String = ""
                Dim key_User As String = user
                Dim key_Password As String = password
                ' The registry is read through its 32-bit view. The local case opens it directly,
                ' and the remote case first impersonates the supplied user.
                If System.Net.Dns.GetHostName.ToUpper = Host.ToUpper Then
                    wmiServices = locator.ConnectServer
                    Try
                        Dim r = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Host, RegistryView.Registry32)
                        Using subKey As RegistryKey = r.OpenSubKey(registryclouds)
                            If subKey IsNot Nothing Then
                                ' The subkey is reopened for each value instead of reusing subKey.
                                key_Registered = r.OpenSubKey(registryclouds).GetValue(registrysku)
                                key_serialnumber = r.OpenSubKey(registryclouds).GetValue(registryproductid)
                            End If
                        End Using
                    Catch ex As Exception
                    End Try
                Else
                    wmiServices = locator.ConnectServer(Host, "root\cimv2", user, password, vbEmpty, NET.microsoft + dominio)
                    Try
                        Dim pHandle As New IntPtr(0)
                        ' The token that LogonUser fills into pHandle is what the WindowsIdentity
                        ' below impersonates. The remote registry read then runs under that user,
                        ' or under the caller's own identity when the logon fails; the token is
                        ' closed after the read.
                        Dim logon As Boolean = LogonUser(key_User, dominio, key_Password, 9, 3, pHandle)
                        Using impersonatedUser As WindowsImpersonationContext = If(logon, New WindowsIdentity(pHandle), WindowsIdentity.GetCurrent()).Impersonate()
                            Try
                                Dim remote = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Host, RegistryView.Registry32)
                                Using subKey As RegistryKey = remote.OpenSubKey(registryclouds)
                                    If subKey IsNot Nothing Then
                                        key_Registered = remote.OpenSubKey(registryclouds).GetValue(registrysku)
                                        key_serialnumber = remote.OpenSubKey(registryclouds).GetValue(registryproductid)
                                    End If
                                End Using
                            Catch ex As Exception
                            End Try

                        End Using
                        CloseHandle(pHandle)
                    Catch ex As Exception
                    End Try
                End If

                ' key_edition is ITAssetTool.OS.ArchitectureMicrosoft followed by the trimmed
                ' registry value. It is appended to the version string below.
                key_edition = ITAssetTool.OS.ArchitectureMicrosoft + Trim(key_Registered)
            End If
            ' Nothing, or an empty key, becomes CST_SERVER_NOT_FOUND. A key of only spaces passes
            ' this check and is trimmed when the object is built.
            If key Is Nothing Then key = CST_SERVER_NOT_FOUND
            If Trim(key.ToString.Length) = 0 Then
                key = CST_SERVER_NOT_FOUND
            End If
        Next

        ' When a serial was read, the version field becomes version, SVB, serial and edition.
        ' Otherwise it is version followed by the edition.
        If key_serialnumber.Length > 0 Then
            osFromWmi = New ITAssetTool.DataType.IATOperatingSystem(0, os_caption, os_version + SVB + key_serialnumber + key_edition,
                                        Trim(key),
                                         os_servicepack, key_architecture, -1, -1)
        Else
            osFromWmi = New ITAssetTool.DataType.IATOperatingSystem(0, os_caption, os_version + key_edition,
                                        Trim(key),
                                         os_servicepack, key_architecture, -1, -1)
        End If
        Return osFromWmi
    End Function
#Region "Comment Process"
    ''' <summary>
    ''' Lists the processes on Host, using the same local-or-credentials connection rule as
    ''' GetOperatingSystem_New.
    ''' </summary>
    Public Shared Function GetProcess_new(Host As String, user As String, password As String, dominio As String)

        Dim locator = CreateObject("WbemScripting.SWbemLocator")
        If System.Net.Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = "" : password = ""
        End If

        Dim wmiServices As Object
        If user = "" Then
            wmiServices = locator.ConnectServer(Host)
        Else
            wmiServices = locator.ConnectServer(Host, "root\cimv2", user, password, vbEmpty, NET.microsoft + dominio)
        End If


        Dim results As Object

        results = wmiServices.ExecQuery(MSO.Process_New)

        Dim listOfProcess As Generic.List(Of IATProcess) = New List(Of IATProcess)()
        Dim process As IATProcess

        For Each oReturn As Object In results

            ' The working set is divided by 1024 with floating-point division, so it is reported
            ' in kilobytes. 2097152 bytes gives "2048" and 1536 gives "1.5".
            process = New IATProcess(0, oReturn.Description.ToString, (oReturn.WorkingSetSize / 1024).ToString, -1)

            listOfProcess.Add(process)
        Next

        Return listOfProcess
    End Function


    ''' <summary>
    ''' This is the local-only counterpart of GetProcess_new. It uses the same query and the same
    ''' kilobyte conversion through System.Management.
    ''' </summary>
    Public Shared Function GetProcess()
        Dim moc As ManagementObjectCollection
        Dim mo As ManagementObject

        Dim moSearch As ManagementObjectSearcher = _
        New ManagementObjectSearcher(MSO.Process_New)
        moc = moSearch.Get
        Dim listOfProcess As Generic.List(Of IATProcess) = New List(Of IATProcess)()
        Dim process As IATProcess

        For Each mo In moc
            process = New IATProcess(0, mo(MSO.Process_Description).ToString, (mo(MSO.Process_WorkingSetSize) / 1024).ToString, -1)

            listOfProcess.Add(process)
        Next
        Return listOfProcess
    End Function

#End Region

    ''' <summary>
    ''' Builds a Computer from the local MSO.ComputerSystem query. The result is Nothing when the
    ''' query returns no rows. With several rows, the last one wins.
    ''' </summary>
    Public Shared Function GetComputer()
        Dim moc As ManagementObjectCollection
        Dim mo As ManagementObject

        Dim moSearch As ManagementObjectSearcher = _
        New ManagementObjectSearcher(MSO.ComputerSystem)
        moc = moSearch.Get
        Dim computer As ITAssetTool.DataType.Computer = Nothing

        ' The BIOS serial is read once, before the loop, and shared by every instance.
        Dim serialnumber As String = GetSerialNumberBios()
        For Each mo In moc
            ' Total memory is divided by 1024 twice and rounded by CInt to megabytes, so
            ' 8589934592 bytes gives "8192". Fields not gathered here are passed as "", -1 or 0.
            computer = New ITAssetTool.DataType.Computer(
                      Trim(My.Computer.Name.ToString),
                      "",
                    Trim(mo(MSO.ComputerSystem_Name).ToString),
                    Trim(mo(MSO.ComputerSystem_Manufacturer).ToString),
                    Trim(mo(MSO.ComputerSystem_Model).ToString),
                   CInt(Trim(CStr(mo(MSO.ComputerSystem_TotalPhysicalMemory) / 1024)) / 1024).ToString,
                    serialnumber.ToString, INFO_NOT_CONFIGURED_SERIALNUMBERCOMPUTER,
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                      -1,
                       -1,
                    "",
                     "",
                     -1,
                     -1,
                     "",
                      "",
                       "",
                    0,
                    0
               )
        Next
        Return computer
    End Function

    ''' <summary>
    ''' If NULL_SPACE occurs at the very start, the result is "". If it occurs anywhere later, the
    ''' text before it is kept. Otherwise the string is returned as given.
    ''' </summary>
    Public Shared Function TrimNulls(ByVal strString As String) As String
        Dim longNull As Long, strNull As String
        strNull = NULL_SPACE
        longNull = InStr(1, strString, strNull)
        Select Case longNull
            Case 1
                TrimNulls = ""
            Case Is > 0
                TrimNulls = strString.Substring(0, longNull - 1)
            Case Else
                TrimNulls = strString
        End Select
    End Function

    ''' <summary>
    ''' A linear scan that reports True when any entry matches on name, version and vendor together.
    ''' An empty list gives False.
    ''' </summary>
    Public Shared Function AlreadyConteinedSoftware(listasoftware As List(Of ITAssetTool.DataType.Software), software As ITAssetTool.DataType.Software)
        For Each s As ITAssetTool.DataType.Software In listasoftware
            If s.NomeSoftware = software.NomeSoftware AndAlso s.VersioneSoftware = software.VersioneSoftware AndAlso s.Vendor = software.Vendor Then Return True

        Next
        Return False
    End Function

End Class
