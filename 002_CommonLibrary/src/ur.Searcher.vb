' ur.ux members read only by the Searcher files (Searcher.vb, Searcher.RemoteEventLog, .SharesVideoBiosAntivirus,
' .ChassisDisks, .Software, .RemoteSoftwarePurchaseDateUser).
' Identities that a Database file also reads (A, ap, aQ, CH, Ck, CP, Ct, I, r, t, ...) live in ur.vb;
' where a Searcher file needs another value under such a spelling, it reads <Spelling>_<n>, declared here,
' as are Searcher-only case variants that need their own value.
Partial Public Module ur

    Partial Public Class ux

        ' WMI scripting: the locator ProgId, its connect call, namespace, locale, authority prefix, query call.
        Public Shared ReadOnly Property D As String = "WbemScripting.SWbemLocator"
        ''' <summary>
        ''' Names the method invoked on the object created from D, so it must match the locator's
        ''' method exactly. Searcher.Moniker makes the same call, passing the host and namespace it
        ''' parsed from a moniker.
        ''' </summary>
        Public Shared ReadOnly Property d_2 As String = "ConnectServer"
        Public Shared ReadOnly Property E_1 As String = "root\cimv2"
        Public Shared ReadOnly Property e As String = ""
        ''' <summary>
        ''' Goes in front of a domain name to form the Authority argument of ConnectServer, in the
        ''' ntlmdomain:&lt;domain&gt; form that the WMI scripting library accepts.
        ''' </summary>
        Public Shared ReadOnly Property F As String = "ntlmdomain:"
        ''' <summary>
        ''' Invoked on the services object that ConnectServer returns, with one of the WQL SELECT
        ''' strings below, to get a collection of matching instances.
        ''' </summary>
        Public Shared ReadOnly Property H As String = "ExecQuery"
        ' Local moniker: G & f_2 & g_2 = winmgmts:\\.\root\cimv2 (f_2 is also the dot looked for in an address).
        Public Shared ReadOnly Property G As String = "winmgmts:\\"
        Public Shared ReadOnly Property f_2 As String = "."
        ''' <summary>
        ''' Starts with a backslash so that it can follow a host directly, unlike E_1. Traced
        ''' through Searcher.Moniker, winmgmts:\\.\root\cimv2 leaves \\.\root\cimv2. The first
        ''' backslash from index 2 is at 3, so the host is "." and the rest is root\cimv2. That rest
        ''' has no colon, so ConnectServer(".", "root\cimv2") runs and its services object is
        ''' returned.
        ''' </summary>
        Public Shared ReadOnly Property g_2 As String = "\root\cimv2"

        ' Searcher.vb: BIOS serial number, local or over the locator.
        Public Shared ReadOnly Property ba_3 As String = "127.0.0.1"
        Public Shared ReadOnly Property bc_3 As String = "SerialNumber"
        Public Shared ReadOnly Property bd_3 As String = "GetSerialNumberBios: "
        ''' <summary>
        ''' Holds the same namespace text as E_1, but as a separate property, so changing one leaves
        ''' the other as it is.
        ''' </summary>
        Public Shared ReadOnly Property bf_3 As String = "root\cimv2"
        Public Shared ReadOnly Property bg_3 As String = "ntlmdomain:"
        Public Shared ReadOnly Property bh_3 As String = "."
        ''' <summary>
        ''' bi &amp; bh_3 &amp; bj gives the same local moniker as G &amp; f_2 &amp; g_2.
        ''' </summary>
        Public Shared ReadOnly Property bi As String = "winmgmts:\\"
        Public Shared ReadOnly Property bj As String = "\root\cimv2"
        ''' <summary>
        ''' Its instances carry the bc_3 property read above.
        ''' </summary>
        Public Shared ReadOnly Property bk_3 As String = "SELECT * FROM Win32_BIOS"

        ' Searcher.RemoteEventLog read_event_new: security log over WMI (Win32_NTLogEvent).
        Public Shared ReadOnly Property J As String = "yyyyMMddHHmmss"
        ''' <summary>
        ''' J formats a time and j_2 follows it to make the 25-character DMTF datetime that WMI
        ''' compares TimeGenerated against. The format gives 14 digits, and the suffix adds 11
        ''' characters: zero microseconds and a "-000" minute offset.
        ''' </summary>
        Public Shared ReadOnly Property j_2 As String = ".000000-000"
        Public Shared ReadOnly Property K As String = "yyyyMMddHHmmss"
        Public Shared ReadOnly Property k_2 As String = ".000000-000"
        ''' <summary>
        ''' Read together: O, the datetime, o_2, L, then l_2 term M term m_2 for each term (joined
        ''' by N_1), then P. For one term x this gives "... TimeGenerated &gt;= '&lt;dt&gt;') AND
        ''' ((Message LIKE '%x%' OR User LIKE '%x%'))". The parentheses opened in O, L and l_2 are
        ''' closed by L, m_2 and P.
        ''' </summary>
        Public Shared ReadOnly Property O As String = "SELECT * FROM Win32_NTLogEvent WHERE (Logfile = 'Security' AND TimeGenerated >= '"
        Public Shared ReadOnly Property o_2 As String = "'"
        Public Shared ReadOnly Property L As String = ") AND ("
        Public Shared ReadOnly Property l_2 As String = "(Message LIKE '%"
        Public Shared ReadOnly Property M As String = "%' OR User LIKE '%"
        Public Shared ReadOnly Property m_2 As String = "%')"
        Public Shared ReadOnly Property N_1 As String = " OR "
        Public Shared ReadOnly Property n As String = " "
        Public Shared ReadOnly Property P As String = ")"
        Public Shared ReadOnly Property p_2 As String = " - "
        ''' <summary>
        ''' This property of each Win32_NTLogEvent holds a DMTF datetime string in the same form
        ''' that J and j_2 build.
        ''' </summary>
        Public Shared ReadOnly Property Q_1 As String = "TimeGenerated"
        Public Shared ReadOnly Property q As String = "en-US"
        Public Shared ReadOnly Property S As String = "Split"
        ''' <summary>
        ''' s_2 and U are the carriage return and line feed that divide an event's Message text into
        ''' lines.
        ''' </summary>
        Public Shared ReadOnly Property s_2 As String = vbCr
        Public Shared ReadOnly Property U As String = vbLf
        Public Shared ReadOnly Property u_2 As String = "0x"  ' Logon IDs (0x3e7) at the message lines read
        Public Shared ReadOnly Property V As String = "|"
        ''' <summary>
        ''' This and the labels that follow, up to aA, are texts looked for in event message lines.
        ''' Their spelling and case must match what Windows writes there.
        ''' </summary>
        Public Shared ReadOnly Property v_2 As String = "Logon Type"
        Public Shared ReadOnly Property W_1 As String = "Type"
        Public Shared ReadOnly Property w As String = "Microsoft-Windows-Remote Desktop Services"
        Public Shared ReadOnly Property X As String = "Logon"
        Public Shared ReadOnly Property x_2 As String = "Disconnected"
        Public Shared ReadOnly Property Y As String = "StartReconnection"
        Public Shared ReadOnly Property y_2 As String = "Session ID"
        Public Shared ReadOnly Property Z_1 As String = "Reconnection"
        ''' <summary>
        ''' This and the names that follow, up to ah_2, are category texts, so any change to them
        ''' changes what is reported.
        ''' </summary>
        Public Shared ReadOnly Property z As String = "LogOnRDP"
        Public Shared ReadOnly Property aA As String = "Caller Computer Name"
        Public Shared ReadOnly Property aa_2 As String = ":3389"
        Public Shared ReadOnly Property aB As String = "Loggeoff"
        Public Shared ReadOnly Property ab_2 As String = "FailedLoginRDP"
        Public Shared ReadOnly Property aC As String = "LockoutRDP"
        Public Shared ReadOnly Property ac_2 As String = "LockoutReleaseRDP"
        Public Shared ReadOnly Property aD As String = "UserCreationRDP"
        Public Shared ReadOnly Property ad_2 As String = "AccountEnabledRDP"
        Public Shared ReadOnly Property aE As String = "PassChangeAttemptRDP"
        Public Shared ReadOnly Property ae_2 As String = "PassResetRDP"
        Public Shared ReadOnly Property aF As String = "AccountDisabledRDP"
        Public Shared ReadOnly Property af_2 As String = "AccountDeletedRDP"
        Public Shared ReadOnly Property aG As String = "GroupSECCREATEDRDP"
        Public Shared ReadOnly Property ag_2 As String = "GroupMemberAddedRDP"
        Public Shared ReadOnly Property aH As String = "GroupMemberRemovedRDP"
        Public Shared ReadOnly Property ah_2 As String = "GroupDeletedRDP"
        ''' <summary>
        ''' Win32_NTLogEvent property holding the name of the computer that logged the event.
        ''' </summary>
        Public Shared ReadOnly Property aI As String = "ComputerName"

        ' Searcher.SharesVideoBiosAntivirus: shares, video, BIOS, antivirus (productState hex digits 2-3: 10/11 on, 00/01 off;
        ' digits 4-5: 00 up to date, 10 out of date).
        Public Shared ReadOnly Property az_2 As String = "SELECT * FROM Win32_Share"
        Public Shared ReadOnly Property aZ As String = "Path"
        Public Shared ReadOnly Property aw As String = "SELECT * FROM Win32_VideoController"
        ''' <summary>
        ''' Win32_VideoController gives this as a DMTF datetime string, in the same form as
        ''' TimeGenerated.
        ''' </summary>
        Public Shared ReadOnly Property aX As String = "DriverDate"
        ' GetVideo_new reads RAM, driver version and name into Video's Ram, DriverVersion, Name (ap_2, apart
        ' from ap, which is the Name read for shares, products and the store).
        Public Shared ReadOnly Property ap_2 As String = "AdapterRAM"
        Public Shared ReadOnly Property ax_2 As String = "DriverVersion"
        Public Shared ReadOnly Property aY As String = "Name"
        ''' <summary>
        ''' Text put in place of a value that could not be read.
        ''' </summary>
        Public Shared ReadOnly Property aL As String = "N/A"
        Public Shared ReadOnly Property BA As String = "SELECT * FROM Win32_BIOS"
        Public Shared ReadOnly Property Ba_2 As String = "ReleaseDate"
        Public Shared ReadOnly Property BB As String = "Manufacturer"
        Public Shared ReadOnly Property Bb_2 As String = "SMBIOSBIOSVersion"
        Public Shared ReadOnly Property BC As String = "."
        ''' <summary>
        ''' Namespace holding AntiVirusProduct, used with host BC. Connecting to root\cimv2 instead
        ''' would not find that class.
        ''' </summary>
        Public Shared ReadOnly Property Bc_2 As String = "root\SecurityCenter2"
        Public Shared ReadOnly Property BD_1 As String = "SELECT * FROM AntiVirusProduct"
        Public Shared ReadOnly Property Bd As String = "productState"
        ''' <summary>
        ''' BF and Bf_2 are the two "off" codes for hex digits 2-3 of productState given above. "00"
        ''' is also the up-to-date code for digits 4-5.
        ''' </summary>
        Public Shared ReadOnly Property BF As String = "00"
        Public Shared ReadOnly Property Bf_2 As String = "01"
        Public Shared ReadOnly Property BG As String = "displayName"
        Public Shared ReadOnly Property Bg_2 As String = "root\cimv2"
        Public Shared ReadOnly Property BH As String = "SELECT * FROM Win32_Product"
        Public Shared ReadOnly Property Bh_2 As String = "Name"

        ' Searcher.ChassisDisks: chassis, physical and logical disks.
        Public Shared ReadOnly Property BK As String = "SELECT * FROM Win32_SystemEnclosure"
        ''' <summary>
        ''' Like g_2, this starts with a backslash so that it can be appended after a host in a
        ''' moniker.
        ''' </summary>
        Public Shared ReadOnly Property Bn As String = "\root\cimv2"
        Public Shared ReadOnly Property BO As String = "SELECT * FROM Win32_DiskDrive"
        Public Shared ReadOnly Property Br As String = "\root\cimv2"
        Public Shared ReadOnly Property BS As String = "SELECT * FROM Win32_DiskDrive"
        Public Shared ReadOnly Property Bt As String = "SELECT * FROM Win32_LogicalDisk WHERE DriveType = 3"
        ''' <summary>
        ''' Gives the full local moniker directly, with the same text that G &amp; f_2 &amp; g_2
        ''' build.
        ''' </summary>
        Public Shared ReadOnly Property BV As String = "winmgmts:\\.\root\cimv2"
        Public Shared ReadOnly Property Bv_2 As String = "SELECT * FROM Win32_DiskDrive"
        Public Shared ReadOnly Property BW_1 As String = "root\cimv2"
        Public Shared ReadOnly Property Bw As String = "SELECT * FROM Win32_DiskDrive"
        Public Shared ReadOnly Property BX As String = "root\cimv2"

        ' Searcher.Software / Searcher.RemoteSoftwarePurchaseDateUser: installed software (WMI Win32_Product and the Uninstall registry keys).
        Public Shared ReadOnly Property CG_1 As String = "SELECT * FROM Win32_Product"
        Public Shared ReadOnly Property Cg As String = "Name"
        ''' <summary>
        ''' Win32_Product's product code, a braced GUID, which is the form MsiExec /x takes.
        ''' </summary>
        Public Shared ReadOnly Property bK_2 As String = "IdentifyingNumber"
        Public Shared ReadOnly Property bl As String = "InstallLocation"
        Public Shared ReadOnly Property Cc As String = "SELECT * FROM Win32_ComputerSystem"
        ''' <summary>
        ''' Win32_ComputerSystem's text describing the processor architecture of the system.
        ''' </summary>
        Public Shared ReadOnly Property CE As String = "SystemType"
        Public Shared ReadOnly Property Cl_2 As String = "SELECT * FROM Win32_ComputerSystem"
        Public Shared ReadOnly Property CI_1 As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
        ''' <summary>
        ''' The Wow6432Node mirror where 64-bit Windows registers 32-bit programs, so reading only
        ''' CI_1 leaves them out.
        ''' </summary>
        Public Shared ReadOnly Property CL As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall"
        ''' <summary>
        ''' Value names read under each subkey of CI_1 or CL. A subkey may lack any of them.
        ''' </summary>
        Public Shared ReadOnly Property Ci As String = "DisplayName"
        Public Shared ReadOnly Property CJ_1 As String = "DisplayVersion"
        Public Shared ReadOnly Property Cj As String = "InstallDate"
        Public Shared ReadOnly Property Cm As String = ""

        ' Searcher.RemoteSoftwarePurchaseDateUser: install date (purchase date) from the registry, and the current user's role.
        Public Shared ReadOnly Property CN_1 As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion"
        ''' <summary>
        ''' Under CN_1, Windows stores this as a DWORD count of seconds since 1970-01-01 UTC, not as
        ''' a date string.
        ''' </summary>
        Public Shared ReadOnly Property Cn As String = "InstallDate"
        Public Shared ReadOnly Property CO As String = "SYSTEM\Setup"
        ''' <summary>
        ''' Looked for under CO, where the names of the subkeys kept for earlier installations begin
        ''' with this text.
        ''' </summary>
        Public Shared ReadOnly Property Co_2 As String = "Source OS"
        ''' <summary>
        ''' This and the names that follow match member names of
        ''' System.Security.Principal.WindowsBuiltInRole, so their spelling must stay exactly as the
        ''' enum has it.
        ''' </summary>
        Public Shared ReadOnly Property bZ As String = "User"
        Public Shared ReadOnly Property CQ As String = "Guest"
        Public Shared ReadOnly Property Cq_2 As String = "PowerUser"
        Public Shared ReadOnly Property CR As String = "AccountOperator"
        Public Shared ReadOnly Property Cr_2 As String = "BackupOperator"
        Public Shared ReadOnly Property CS As String = "PrintOperator"
        Public Shared ReadOnly Property Cs_2 As String = "Replicator"

    End Class

End Module
