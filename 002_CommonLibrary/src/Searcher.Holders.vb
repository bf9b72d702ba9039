' String holders read by the Searcher files: WMI classes, properties and monikers, registry keys and values,
' LDAP paths and attributes, and the pieces the code joins them with.

' Searcher.NetworkOsProcessesComputer: local WMI queries (ManagementObjectSearcher) and the properties read from them.
Public Class MSO
    ''' <summary>
    ''' Runs in the local root\cimv2 namespace and yields one Win32_ComputerSystem instance for the
    ''' machine; the four property names below are read from that instance, and TotalPhysicalMemory
    ''' comes back in bytes.
    ''' </summary>
    Public Shared ReadOnly Property ComputerSystem As String = "SELECT * FROM Win32_ComputerSystem"
    Public Shared ReadOnly Property ComputerSystem_Name As String = "Name"
    Public Shared ReadOnly Property ComputerSystem_Model As String = "Model"
    Public Shared ReadOnly Property ComputerSystem_Manufacturer As String = "Manufacturer"
    Public Shared ReadOnly Property ComputerSystem_TotalPhysicalMemory As String = "TotalPhysicalMemory"
    ''' <summary>
    ''' The IPEnabled filter drops adapters that have no IP stack bound. IPAddress, IPSubnet,
    ''' DefaultIPGateway and DNSServerSearchOrder are string arrays in WMI, and IPAddress can hold
    ''' IPv4 and IPv6 entries side by side.
    ''' </summary>
    Public Shared ReadOnly Property Network As String = "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = True"
    Public Shared ReadOnly Property Network_Caption As String = "Caption"
    Public Shared ReadOnly Property Network_Description As String = "Description"
    Public Shared ReadOnly Property Network_MacAddress As String = "MACAddress"
    Public Shared ReadOnly Property Network_IPAddress As String = "IPAddress"
    Public Shared ReadOnly Property Network_IPSubnet As String = "IPSubnet"
    Public Shared ReadOnly Property Network_DefaultIPGateway As String = "DefaultIPGateway"
    Public Shared ReadOnly Property Network_DNSServerSearchOrder As String = "DNSServerSearchOrder"
    Public Shared ReadOnly Property Network_IPAddress_DHCP As String = "DHCPEnabled"
    ''' <summary>
    ''' The same query text also appears as Search.OperatingSystemQuery, ROOT.cimv2.Bj and
    ''' ROOT.WmiQuery.OperatingSystem_Select, and each holder keeps its own copy, so editing one
    ''' leaves the others unchanged.
    ''' </summary>
    Public Shared ReadOnly Property OperatingSystem As String = "SELECT * FROM Win32_OperatingSystem"
    Public Shared ReadOnly Property Process_New As String = "SELECT * FROM Win32_Process"
    Public Shared ReadOnly Property Process_Description As String = "Description"
    ''' <summary>
    ''' Win32_Process reports WorkingSetSize in bytes.
    ''' </summary>
    Public Shared ReadOnly Property Process_WorkingSetSize As String = "WorkingSetSize"
End Class

' Searcher.DisplayProcessorOsServices: display, processor, operating system, resolution, services.
Public Class Search
    ''' <summary>
    ''' This is the COM ProgID of the scripting locator. Its ConnectServer takes server, namespace,
    ''' user, password, locale and authority in that order, and the empty ConnectLocale selects the
    ''' default locale.
    ''' </summary>
    Public Shared ReadOnly Property LocatorClass As String = "WbemScripting.SWbemLocator"
    Public Shared ReadOnly Property DefaultText As String = ""
    Public Shared ReadOnly Property DefaultNamespace As String = "root\cimv2"
    ''' <summary>
    ''' WmiMonitorID lives in root\wmi, not root\cimv2, so DisplayQuery has to run against this
    ''' namespace. Its name and serial fields are arrays of character codes rather than text.
    ''' </summary>
    Public Shared ReadOnly Property DisplayNamespace As String = "root\wmi"
    Public Shared ReadOnly Property ConnectLocale As String = ""
    ''' <summary>
    ''' The domain name is appended straight after the colon to ask for NTLM authentication.
    ''' </summary>
    Public Shared ReadOnly Property AuthorityPrefix As String = "ntlmdomain:"
    Public Shared ReadOnly Property DisplayQuery As String = "SELECT * FROM WmiMonitorID"
    Public Shared ReadOnly Property LocalComputer As String = "."
    Public Shared ReadOnly Property MonikerPrefix As String = "winmgmts:\\"
    ''' <summary>
    ''' The moniker is built as MonikerPrefix &amp; LocalComputer &amp; MonikerSuffix, which gives
    ''' winmgmts:\\.\root\cimv2; the "." stands for the local computer.
    ''' </summary>
    Public Shared ReadOnly Property MonikerSuffix As String = "\root\cimv2"
    Public Shared ReadOnly Property ProcessorQuery As String = "SELECT * FROM Win32_Processor"
    Public Shared ReadOnly Property ProcessorKey As String = "DeviceID"
    ''' <summary>
    ''' MaxClockSpeed is in MHz, and there is one Win32_Processor instance per DeviceID, for example
    ''' CPU0.
    ''' </summary>
    Public Shared ReadOnly Property ProcessorDetail As String = "MaxClockSpeed"
    Public Shared ReadOnly Property OperatingSystemQuery As String = "SELECT * FROM Win32_OperatingSystem"
    Public Shared ReadOnly Property VersionProperty As String = "Version"
    Public Shared ReadOnly Property ArchitectureProperty As String = "OSArchitecture"
    ''' <summary>
    ''' The path is relative to HKEY_LOCAL_MACHINE. CSDVersion exists only when a service pack is
    ''' installed, and ReleaseId is absent on some builds, so either read can come back empty.
    ''' </summary>
    Public Shared ReadOnly Property CurrentVersionKey As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion"
    Public Shared ReadOnly Property ReleaseIdValue As String = "ReleaseId"
    Public Shared ReadOnly Property ServicePackValue As String = "CSDVersion"
    Public Shared ReadOnly Property BuildPrefix As String = " Build "
    Public Shared ReadOnly Property DisplayConfigurationQuery As String = "SELECT * FROM Win32_DisplayConfiguration"
    ''' <summary>
    ''' Width and height of 1920 and 1080 joined with this separator give "1920x1080".
    ''' </summary>
    Public Shared ReadOnly Property ResolutionSeparator As String = "x"
    ''' <summary>
    ''' The query has no WHERE clause, so it returns every installed service.
    ''' </summary>
    Public Shared ReadOnly Property ServiceQuery As String = "SELECT * FROM Win32_Service"
End Class

' Searcher.AntivirusUptimeMonitor: namespaces, monikers and queries, grouped by WMI namespace.
Public Class ROOT
    Public Class cimv2
        Public Shared ReadOnly Property D As String = "WbemScripting.SWbemLocator"
        Public Shared ReadOnly Property BI As String = "root\cimv2"
        Public Shared ReadOnly Property Bj As String = "SELECT * FROM Win32_OperatingSystem"
        ' Local moniker: G & f & g_2 = winmgmts:\\.\root\cimv2
        Public Shared ReadOnly Property G As String = "winmgmts:\\"
        Public Shared ReadOnly Property f As String = "."
        Public Shared ReadOnly Property g_2 As String = "\root\cimv2"
    End Class
    Public Class SecurityCenter
        ''' <summary>
        ''' AntiVirusProduct is queried in this namespace rather than root\cimv2.
        ''' </summary>
        Public Shared ReadOnly Property Z As String = "root\SecurityCenter2"
    End Class
    Public Class wmi
        ''' <summary>
        ''' This is a complete moniker for the local root\wmi namespace, while Display holds the
        ''' bare namespace name for ConnectServer.
        ''' </summary>
        Public Shared ReadOnly Property WmiMonitorBasicDisplayParams As String = "winmgmts:\\.\root\wmi"
        Public Shared ReadOnly Property Display As String = "root\wmi"
    End Class
    Public Class WmiQuery
        Public Shared ReadOnly Property AntivirusProduct As String = "SELECT * FROM AntiVirusProduct"
        Public Shared ReadOnly Property OperatingSystem_Select As String = "SELECT * FROM Win32_OperatingSystem"
        ''' <summary>
        ''' A machine without a battery returns no instances, so an empty result is a normal
        ''' outcome.
        ''' </summary>
        Public Shared ReadOnly Property Win32_Battery As String = "SELECT * FROM Win32_Battery"
        Public Shared ReadOnly Property WmiMonitorBasicDisplayParams As String = "SELECT * FROM WmiMonitorBasicDisplayParams"
    End Class
End Class

' Searcher.AntivirusUptimeMonitor: hex digits of AntiVirusProduct.productState (2-3: 10/11 on, 00/01 off; 4-5: 00 up to date,
' 10 out of date), the connect locale, and the value for an unknown state or size.
Public Class DATA_Value
    ''' <summary>
    ''' Compared as text against two-digit slices of productState written as six hex digits. For
    ''' example, 397568 is 061100: offsets 2-3 give "11" (on) and offsets 4-5 give "00" (up to
    ''' date).
    ''' </summary>
    Public Shared ReadOnly Property c As String = "10"
    Public Shared ReadOnly Property c_cl As String = "11"
    Public Shared ReadOnly Property o As String = "00"
    Public Shared ReadOnly Property o_cl As String = "01"
    Public Shared ReadOnly Property n As String = ""
    Public Shared ReadOnly Property NotN_N As String = "N/A"
End Class

' Searcher.AntivirusUptimeMonitor: authority prefix of ConnectServer.
Public Class DOMAIN_C
    Public Shared ReadOnly Property nordaria As String = "ntlmdomain:"
End Class

' Searcher.ComputerUsersGroups: computer, local users and groups over the locator; ManagementClass of group membership.
Public Class VariousConst
    Public Shared ReadOnly Property Vuoto As String = ""
    ''' <summary>
    ''' Despite the member name, this holds the Win32_ComputerSystem query.
    ''' </summary>
    Public Shared ReadOnly Property Zero As String = "SELECT * FROM Win32_ComputerSystem"
    ''' <summary>
    ''' Compared as text with WMI Booleans converted to strings, which .NET renders as "True" and
    ''' "False", so the case must match exactly.
    ''' </summary>
    Public Shared ReadOnly Property Uno As String = "True"
    Public Shared ReadOnly Property Vero As String = "True"
    Public Shared ReadOnly Property Falso As String = "False"
    ''' <summary>
    ''' In a Win32_GroupUser row, PartComponent is the object path of the member and GroupComponent
    ''' is the object path of the group.
    ''' </summary>
    Public Shared ReadOnly Property Part As String = "PartComponent"
    Public Shared ReadOnly Property Group As String = "GroupComponent"
    ''' <summary>
    ''' The doubled quote in VB source yields a single double-quote character. It closes the
    ''' GroupComponent path opened at the end of QueryLanguage.Query_GroupToUserLocal.
    ''' </summary>
    Public Shared ReadOnly Property VirgoletteDopp As String = """"
    Public Shared ReadOnly Property PartLocalPwr As String = ""
    Public Shared ReadOnly Property LocalGrpSeparator As String = "@"
    Public Shared ReadOnly Property PartLocalGrp As String = "Name="
    ''' <summary>
    ''' Placed after the machine name, it closes the Domain quote and selects the group.
    ''' Query_GroupToUserLocal &amp; "PC1" &amp; Doppiaf &amp; VirgoletteDopp gives SELECT * FROM
    ''' Win32_GroupUser WHERE GroupComponent = "Win32_Group.Domain='PC1',Name='Administrators'". It
    ''' matches only where the group carries that English name.
    ''' </summary>
    Public Shared ReadOnly Property Doppiaf As String = "',Name='Administrators'"
    Public Shared ReadOnly Property SiAdmin As String = "True"
    Public Shared ReadOnly Property NoAdmin As String = "False"
    Public Shared ReadOnly Property Password_No_Cambiabile As String = "Password not changeable"
    Public Shared ReadOnly Property Password_Obbligatoria As String = "Password required"
    Public Shared ReadOnly Property NonDefinito As String = "Not defined"
    Public Shared ReadOnly Property DisposeMethodCall As String = "Dispose called"
    Public Shared ReadOnly Property FinalizeCall As String = "Finalize called"
End Class

Public Class ObjConst
    ''' <summary>
    ''' Despite the member name, this holds the locator ProgID, not a .NET type name.
    ''' </summary>
    Public Shared ReadOnly Property ManagementObjectSearcher As String = "WbemScripting.SWbemLocator"
    ''' <summary>
    ''' The LocalAccount filter keeps domain accounts out of the result.
    ''' </summary>
    Public Shared ReadOnly Property WinLocalUser As String = "SELECT * FROM Win32_UserAccount WHERE LocalAccount = True"
    Public Shared ReadOnly Property WinLocalGroup As String = "SELECT * FROM Win32_Group WHERE LocalAccount = True"
    Public Shared ReadOnly Property WinLocalGroupUser As String = "Win32_UserAccount"
End Class

Public Class QueryLanguage
    ''' <summary>
    ''' Despite the member name, this holds a namespace and not a query.
    ''' </summary>
    Public Shared ReadOnly Property Query_Computersystem As String = "root\cimv2"
    ''' <summary>
    ''' The doubled quotes produce one double quote, which opens the quoted GroupComponent path.
    ''' Domain=' is left open for the machine name that follows.
    ''' </summary>
    Public Shared ReadOnly Property Query_GroupToUserLocal As String = "SELECT * FROM Win32_GroupUser WHERE GroupComponent = ""Win32_Group.Domain='"
End Class

Public Class Impersonation
    Public Shared ReadOnly Property Impersonate As String = ""
End Class

Public Class ConstTokens
    Public Shared ReadOnly Property DomTokens As String = "ntlmdomain:"
    ''' <summary>
    ''' Comma and equals sign split an object path of the form key='value',key='value' into its
    ''' parts.
    ''' </summary>
    Public Shared ReadOnly Property Virgola As String = ","
    Public Shared ReadOnly Property Uguale As String = "="
End Class

Public Class WmiConst
    Public Shared ReadOnly Property GoupToUser As String = "Win32_GroupUser"
End Class

Public Class LdapConst
    ''' <summary>
    ''' RootDSE is the directory's root entry, which publishes naming contexts such as
    ''' defaultNamingContext.
    ''' </summary>
    Public Shared ReadOnly Property Rootdse As String = "LDAP://RootDSE"
    Public Shared ReadOnly Property ldap As String = "LDAP://"
    Public Shared ReadOnly Property ldap_UsernameGroup As String = "(&(objectClass=user)(sAMAccountName="
    ''' <summary>
    ''' The filter is built as prefix &amp; account &amp; suffix, for example
    ''' (&amp;(objectClass=user)(sAMAccountName=user1)).
    ''' </summary>
    Public Shared ReadOnly Property ldap_UsernameGroup_a As String = "))"
    ''' <summary>
    ''' lastLogon is kept separately on each domain controller and is not replicated. It is stored
    ''' as a large integer counting 100-nanosecond intervals since 1601.
    ''' </summary>
    Public Shared ReadOnly Property UltimoLogin As String = "lastLogon"
    ''' <summary>
    ''' The WinNT provider addresses local objects. Its group class is named "group", and "Members"
    ''' is the group method that enumerates members.
    ''' </summary>
    Public Shared ReadOnly Property CompNamme As String = "WinNT://"
    Public Shared ReadOnly Property Group As String = "group"
    Public Shared ReadOnly Property Member As String = "Members"
End Class

' Searcher.ComputerUsersGroups: text whose presence in the host's address marks it as enabled (an IPv6 form).
Public Class ConstIP
    Public Shared ReadOnly Property Esadecimale As String = ":"
End Class

Namespace ITAssetTool

    ' Searcher.NetworkOsProcessesComputer: put before the registry edition in the operating system version text.
    Public Class OS
        Public Shared ReadOnly Property ArchitectureMicrosoft As String = " "
    End Class

    Namespace DataType

        ' Searcher.NetworkOsProcessesComputer (imports DataType). Friend: a Public NET would hide System.Net from Searcher.ComputerUsersGroups and SMNP.
        Friend Class NET
            ''' <summary>
            ''' The "." separates IPv4 octets and does not occur in plain IPv6 text.
            ''' </summary>
            Public Shared ReadOnly Property ipv4 As String = "."
            Public Shared ReadOnly Property microsoft As String = "ntlmdomain:"
        End Class

    End Namespace

End Namespace

' Searcher's own members: k.X in Searcher.PrintersVideoShares (on a New Searcher), bare names in Searcher.AntivirusUptimeMonitor and Searcher.NetworkOsProcessesComputer.
Partial Public Class Searcher

    ' Searcher.PrintersVideoShares: moniker pieces (A & SecreTa & T / B), driver date parse, printer states, locator call.
    Public ReadOnly Property A As String = "winmgmts:"
    ''' <summary>
    ''' The moniker is built as A &amp; SecreTa &amp; T, which gives
    ''' winmgmts:{impersonationLevel=impersonate}!\\.\root\cimv2; WMI then acts with the caller's
    ''' identity on the local machine.
    ''' </summary>
    Public ReadOnly Property SecreTa As String = "{impersonationLevel=impersonate}!\\."
    Public ReadOnly Property T As String = "\root\cimv2"
    Public ReadOnly Property B As String = "\root\cimv2"
    Public ReadOnly Property C As String = "en-US"
    ''' <summary>
    ''' The format matches the first 14 characters of a WMI datetime, so "20190315000000.000000-000"
    ''' must be cut to "20190315000000" before an exact parse with the en-US culture in C.
    ''' </summary>
    Public ReadOnly Property D As String = "yyyyMMddHHmmss"
    Public ReadOnly Property e As String = ""
    ' ExtendedPrinterStatus 3, 4, 7, 9, 10, 11, 16; n when none of them.
    Public ReadOnly Property f As String = "Idle"
    Public ReadOnly Property g As String = "Printing"
    Public ReadOnly Property h As String = "Offline"
    Public ReadOnly Property i As String = "Error"
    Public ReadOnly Property j As String = "Busy"
    Public ReadOnly Property k As String = "Not Available"
    Public ReadOnly Property l As String = "Pending Deletion"
    ''' <summary>
    ''' This is an instance member, unlike DATA_Value.n, so reading it needs a Searcher object.
    ''' </summary>
    Public ReadOnly Property n As String = "Unknown"
    Public ReadOnly Property m As String = "GetPrinter: "
    Public ReadOnly Property S As String = " - "
    ''' <summary>
    ''' W, X and Y repeat Search.LocatorClass, DefaultNamespace and AuthorityPrefix as instance
    ''' members.
    ''' </summary>
    Public ReadOnly Property W As String = "WbemScripting.SWbemLocator"
    Public ReadOnly Property X As String = "root\cimv2"
    Public ReadOnly Property Y As String = "ntlmdomain:"
    Public ReadOnly Property Z As String = ""

    ' Searcher.AntivirusUptimeMonitor / Searcher.NetworkOsProcessesComputer.
    Public Shared ReadOnly Property NOTHING_ As String = ""
    ''' <summary>
    ''' This is the character with code 0, which fixed-length text may carry as padding.
    ''' </summary>
    Public Shared ReadOnly Property NULL_SPACE As String = vbNullChar
    ''' <summary>
    ''' Several values become one text, so two addresses a and b are stored as "a;b".
    ''' </summary>
    Public Shared ReadOnly Property DELIMETER_NETWORK As String = ";"
    Public Shared ReadOnly Property DELIMETER_MONITOR_LAYOUT As String = "x"
    Public Shared ReadOnly Property CST_SERVER_NOT_FOUND As String = "Not found"
    Public Shared ReadOnly Property INFO_NOT_CONFIGURED_SERIALNUMBERCOMPUTER As String = "Not configured"
    Public Shared ReadOnly Property SVB As String = " "
    ' Office: the version-dependent ProgId of Word under HKEY_CLASSES_ROOT\Word.Application\CurVer.
    Public Shared ReadOnly Property registryclassroot As String = "Word.Application\CurVer"
    ''' <summary>
    ''' The suffixes 8, 9, 11, 12 and 14 are Word major versions. Any other ProgID, such as
    ''' Word.Application.16, equals none of these five.
    ''' </summary>
    Public Shared ReadOnly Property OFFICE97 As String = "Word.Application.8"
    Public Shared ReadOnly Property OFFICE2000 As String = "Word.Application.9"
    Public Shared ReadOnly Property OFFICE2003 As String = "Word.Application.11"
    Public Shared ReadOnly Property OFFICE2007 As String = "Word.Application.12"
    Public Shared ReadOnly Property OFFICE2010 As String = "Word.Application.14"
    Public Shared ReadOnly Property CST_OFFICE97 As String = "Office 97"
    Public Shared ReadOnly Property CST_OFFICE2000 As String = "Office 2000"
    Public Shared ReadOnly Property CST_OFFICE2003 As String = "Office 2003"
    Public Shared ReadOnly Property CST_OFFICE2007 As String = "Office 2007"
    Public Shared ReadOnly Property CST_OFFICE2010 As String = "Office 2010"
    ' Windows edition and product id: the key and the values GetOperatingSystem_New reads (a member named
    ' registrykey would hide the type RegistryKey in Searcher).
    Public Shared ReadOnly Property registryclouds As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion"
    Public Shared ReadOnly Property registrysku As String = "EditionID"
    Public Shared ReadOnly Property registryproductid As String = "ProductId"

End Class
