Imports System.Management
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.ServiceProcess
Imports CommonLibrary.ITAssetTool.DataType
Imports Microsoft.Win32
Partial Public Class Searcher

    ''' <summary>
    ''' Collects hardware and system inventory from Windows through WMI and turns each returned
    ''' object into a record of the inventory data types. The host-taking methods share one pattern:
    ''' create the scripting locator, drop the credentials when the target matches this machine's
    ''' DNS host name, connect with or without user, password and domain authority, run one query
    ''' and read each returned object late-bound. GetProcessor and GetOperatingSystem only read the
    ''' local computer, and GetOperatingSystem also reads the 32-bit registry view for the release
    ''' id. Each call stands alone and no state is shared between them.
    ''' </summary>
    Public Shared Function GetDisplay_new(Host As String,
                              user As String,
                              password As String, dominio As String)

        Dim objWMIService As Object = CreateObject(Search.LocatorClass, Search.DefaultText)
        ' The check ignores case and only matches the bare DNS host name. WMI rejects explicit
        ' credentials on local connections, so clearing them here makes the next step take the
        ' ConnectServer branch that passes no credentials.
        If Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = Search.DefaultText
            password = Search.DefaultText
        End If

        ' Both branches name the display namespace; only the credential branch passes the domain,
        ' behind Search.AuthorityPrefix, as the authority.
        Dim objWMIDisplay = If(user = Search.DefaultText,
            objWMIService.ConnectServer(Host, Search.DisplayNamespace),
            objWMIService.ConnectServer(Host, Search.DisplayNamespace, user, password, Search.ConnectLocale, Search.AuthorityPrefix & dominio))

        Dim name, productCode, serie As String
        name = Search.DefaultText
        productCode = Search.DefaultText
        serie = Search.DefaultText
        Dim objItemsDisplay As Object = objWMIDisplay.ExecQuery(Search.DisplayQuery)
        Dim _Display As Display = Nothing

        Dim datadisplay As New List(Of Display)
        For Each objItem In objItemsDisplay
            ' Any failure while reading or converting one monitor's identity bytes lands in the
            ' empty Catch, so that monitor is skipped and the loop moves on to the next.
            Try

                name = BytesToString(objItem.MonitorManufacturerID())
                productCode = BytesToString(objItem.ProductCodeID())
                serie = BytesToString(objItem.SerialNumberID())
                _Display = New Display(Nothing, serie, productCode, name, Nothing, Nothing, Date.Now)


                ' Only records whose Name is not Nothing are kept; the other fields are not
                ' checked.
                If Not _Display.Name Is Nothing Then
                    datadisplay.Add(_Display)
                End If


            Catch ex As Exception

            End Try
        Next

        Return datadisplay

    End Function



    ''' <summary>
    ''' Reads processors of the local machine only, through a moniker built around
    ''' Search.LocalComputer, so it takes no host or credentials. The key and detail values are read
    ''' late-bound by the property names held in Search.ProcessorKey and Search.ProcessorDetail.
    ''' </summary>
    Public Shared Function GetProcessor()
        Dim computerName As String = Search.LocalComputer
        Dim data As Object = GetObject(Search.MonikerPrefix & computerName & Search.MonikerSuffix).ExecQuery(Search.ProcessorQuery)

        Dim _Processor As Processor = Nothing
        Dim ListProcessor As New List(Of Processor)

        ' There is no Try in this loop, so a property that is Nothing makes ToString throw and the
        ' whole call ends instead of skipping one processor.
        For Each result In data
            _Processor = New Processor(CallByName(result, Search.ProcessorKey, CallType.Get).ToString(),
                                       Trim(result.Manufacturer.ToString()),
                                       Trim(result.Architecture.ToString()),
                                       Trim(result.NumberOfCores.ToString()),
                                       Trim(result.ProcessorId.ToString()),
                                       Trim(result.Name.ToString()),
                                       Trim(result.SocketDesignation.ToString()),
                                       Trim(CallByName(result, Search.ProcessorDetail, CallType.Get).ToString()), Date.Now)

            If _Processor.Id_Processor <> Nothing Then
                ListProcessor.Add(_Processor)
            End If

        Next
        Return ListProcessor

    End Function


    ''' <summary>
    ''' Same mapping as GetProcessor, but the query runs on the connection made to Host, so a remote
    ''' computer can be read.
    ''' </summary>
    Public Shared Function GetProcessor_new(Host As String, user As String,
                                  password As String, dominio As String)


        Dim objWMIService As Object = CreateObject(Search.LocatorClass, Search.DefaultText)
        If Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = Search.DefaultText
            password = Search.DefaultText
        End If


        Dim objWMIProcessor = If(user = Search.DefaultText,
        objWMIService.ConnectServer(Host),
       objWMIService.ConnectServer(Host, Search.DefaultNamespace, user, password, Search.ConnectLocale, Search.AuthorityPrefix & dominio))

        Dim computerName As String = Search.LocalComputer
        Dim wmiData As Object
        wmiData = GetObject(Search.MonikerPrefix & computerName & Search.MonikerSuffix)
        ' The processor rows come from the Host connection opened above.
        Dim data As Object = objWMIProcessor.ExecQuery(Search.ProcessorQuery)

        Dim _Processor As Processor = Nothing
        Dim ListProcessor As New List(Of Processor)

        For Each result In data
            _Processor = New Processor(CallByName(result, Search.ProcessorKey, CallType.Get).ToString(),
                                       Trim(result.Manufacturer.ToString()),
                                       Trim(result.Architecture.ToString()),
                                       Trim(result.NumberOfCores.ToString()),
                                       Trim(result.ProcessorId.ToString()),
                                       Trim(result.Name.ToString()),
                                       Trim(result.SocketDesignation.ToString()),
                                       Trim(CallByName(result, Search.ProcessorDetail, CallType.Get).ToString()), Date.Now)

            If _Processor.Id_Processor <> Nothing Then
                ListProcessor.Add(_Processor)
            End If

        Next
        Return ListProcessor

    End Function


    ''' <summary>
    ''' Builds one record for the local operating system; key is only trimmed and stored.
    ''' </summary>
    Public Shared Function GetOperatingSystem(key As String)
        Dim wmiData As New ManagementObjectSearcher(Search.OperatingSystemQuery)
        Dim _OperatingSystem As IATOperatingSystem = Nothing
        Dim os_name As String = Search.DefaultText
        Dim os_version As String = Search.DefaultText
        Dim os_arquitecture As String = Search.DefaultText
        Dim platform As String = Search.DefaultText
        Dim data As ManagementObjectCollection = wmiData.Get()
        ' If several rows come back, each pass overwrites the variables and the last row wins.
        ' Name and platform come from My.Computer.Info, not from WMI.
        For Each result As ManagementObject In data
            os_name = Trim(My.Computer.Info.OSFullName)
            os_version = Trim(result.Item(Search.VersionProperty).ToString())
            os_arquitecture = Trim(result.Item(Search.ArchitectureProperty).ToString())
            platform = Trim(My.Computer.Info.OSPlatform)

        Next
        Dim ReleaseId As String = Search.DefaultText
        Dim Build As String = Search.DefaultText
        Dim Service_Pack As String = Search.DefaultText
        ' The major version is the text before the first dot, compared as a number through late
        ' binding: "10.0.19045" gives 10 and reads the registry, while "6.1.7601" gives 6 and
        ' leaves Build at Search.DefaultText.
        If (os_version.ToString.Split("."c)(0) >= 10) Then

            ' A missing key or denied access is swallowed, leaving ReleaseId and Service_Pack at
            ' their defaults.
            Try
                ' Opening the 32-bit view explicitly reads the same view whether this process runs
                ' as 32-bit or 64-bit.
                Dim regkey1 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)

                Dim path_subkey As String = Search.CurrentVersionKey
                Using rk As RegistryKey = regkey1.OpenSubKey(path_subkey)
                    If rk IsNot Nothing Then
                        ReleaseId = regkey1.OpenSubKey(path_subkey).GetValue(Search.ReleaseIdValue)
                        Service_Pack = regkey1.OpenSubKey(path_subkey).GetValue(Search.ServicePackValue)
                    End If

                End Using

            Catch ex As Exception

            End Try

            ' The prefix is added even when the registry read failed and ReleaseId is still the
            ' default text.
            Build = Search.BuildPrefix & Trim(ReleaseId)

        End If
        ' GetValue returns Nothing for a missing value, so both Nothing and an empty value produce
        ' the shorter version string without the service pack.
        If Service_Pack IsNot Nothing AndAlso Service_Pack.Length > 0 Then
            _OperatingSystem = New IATOperatingSystem(0, os_name, os_version & Search.LocalComputer & Service_Pack & Build, Trim(key.ToString), os_arquitecture, platform, -1, -1)

        Else
            _OperatingSystem = New IATOperatingSystem(0, os_name, os_version & Build, Trim(key.ToString), os_arquitecture, platform, -1, -1)

        End If

        Return _OperatingSystem

    End Function

    ''' <summary>
    ''' Returns one resolution string, width then separator then height, from the target's display
    ''' configuration rows, or Search.DefaultText when no row qualifies.
    ''' </summary>
    Public Shared Function GetResolutionNew(Optional host As String = "", Optional user As String = "",
                                  Optional password As String = "", Optional dominio As String = "") As Object


        Dim objWMIService As Object = CreateObject(Search.LocatorClass, Search.DefaultText)
        If Dns.GetHostName.ToUpper = host.ToUpper Then
            user = Search.DefaultText
            password = Search.DefaultText
        End If

        Dim objWMIDisplayConfiguration = If(user = Search.DefaultText,
            objWMIService.ConnectServer(host),
            objWMIService.ConnectServer(host, Search.DefaultNamespace, user, password, Search.ConnectLocale, Search.AuthorityPrefix & dominio))

        Dim colDisplayConfiguration As Object = objWMIDisplayConfiguration.ExecQuery(Search.DisplayConfigurationQuery)


        Dim resolution As String = Search.DefaultText
        For Each objItem As Object In colDisplayConfiguration

            ' A row whose PelsHeight or PelsWidth is Nothing throws on ToString and is skipped by
            ' the empty Catch.
            Try
                Dim PelsHeight As Object = objItem.PelsHeight
                Dim PelsWidth As Object = objItem.PelsWidth
                ' Both sizes need at least three digits. Each qualifying row overwrites resolution, so
                ' the last one wins, not the largest: rows 1920x1080 then 1280x1024 return 1280
                ' and 1024 joined by the separator.
                If PelsHeight.ToString.Length > 2 And PelsWidth.ToString.Length > 2 Then
                    resolution = PelsWidth & Search.ResolutionSeparator & PelsHeight
                End If
            Catch ex As Exception

            End Try
        Next

        Return resolution

    End Function
    ''' <summary>
    ''' Returns one Service record for every row of the target's service query.
    ''' </summary>
    Public Shared Function GeServicesNew(Optional host As String = "", Optional user As String = "",
                                  Optional password As String = "", Optional dominio As String = "")

        Dim objWMIService As Object = CreateObject(Search.LocatorClass, Search.DefaultText)
        Dim ls_services As New List(Of Service)
        If Dns.GetHostName.ToUpper = host.ToUpper Then
            user = Search.DefaultText
            password = Search.DefaultText
        End If

        Dim objWMIServices = If(user = Search.DefaultText,
            objWMIService.ConnectServer(host),
            objWMIService.ConnectServer(host, Search.DefaultNamespace, user, password, Search.ConnectLocale, Search.AuthorityPrefix & dominio))

        Dim data As Object = objWMIServices.ExecQuery(Search.ServiceQuery)
        ' The timestamp is taken once before the loop, so every record from one call carries the
        ' same creation time.
        Dim created = DateTime.Now

        For Each result In data

            ' These reads sit outside the Try: a row whose Name is Nothing throws here and ends
            ' the call, while a constructor failure below only skips that service.
            Dim service_type As Object = result.ServiceType
            Dim name As String = result.Name.ToString
            Dim start_mode As Object = result.StartMode
            Dim startname As Object = result.StartName
            Dim description As Object = result.Description
            Try

                Dim _service As New Service(1, service_type, name, start_mode, description, startname, created)
                ls_services.Add(_service)

            Catch ex As Exception

            End Try

        Next

        Return ls_services


    End Function

End Class
