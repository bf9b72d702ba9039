Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Net.NetworkInformation
Imports System.Net
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Partial Public Class Searcher
    Implements IDisposable

    Private Disposed As Boolean

    ''' <summary>
    ''' Declared through Auto, so the platform picks the character set; on success the token handle
    ''' comes back through Token and must later be released with CloseHandle.
    ''' </summary>
    Private Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal un As String, ByVal domain As String, ByVal pw As String, ByVal LogonType As Integer, ByVal LogonProvider As Integer, ByRef Token As IntPtr) As Boolean

    Public Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal handle As IntPtr) As Boolean

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns a Boolean boxed as Object, True when an adapter that is up lists, among its DNS
    ''' servers, either this host's own address or the fixed ur.ux.ba address.
    ''' </summary>
    Public Shared Function IS_AD() As Object
        For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()


            If adapter.OperationalStatus = OperationalStatus.Up Then
                ' Only the first address that the host name resolves to is compared, so a machine
                ' with several addresses matches on that one alone.
                Dim localIP = Dns.GetHostByName(Dns.GetHostName()).AddressList(0).ToString()


                Dim dnsAddresses As IPAddressCollection = adapter.GetIPProperties().DnsAddresses

                For Each dnsAddress In dnsAddresses
                    If dnsAddress.ToString = Trim(localIP) Or dnsAddress.ToString = ur.ux.ba_3 Then
                        Return True

                    End If

                Next
            End If

        Next
        Return False
    End Function

    ''' <summary>
    ''' Queries WMI on the local machine and returns the ur.ux.bc property of the first result that
    ''' has one; an empty result set and any exception both end in ur.ux.A.
    ''' </summary>
    Public Shared Function GetSerialNumberBios() As String
        Try
            Dim res As Object
            Dim query As SelectQuery = New SelectQuery(ur.ux.b_2)
            Dim search As New ManagementObjectSearcher(query)
            For Each info As ManagementObject In search.Get()

                res = info(ur.ux.bc_3)
                If res IsNot Nothing Then
                    Return res.ToString()
                End If
            Next
            Return ur.ux.A
        Catch ex As Exception
            Console.WriteLine(ur.ux.bd_3 + ex.Message)
            ' The full exception text goes to the debug log, while the console gets only the
            ' message.
            Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.ux.bd_3 + ex.ToString, 0)
            Return ur.ux.A

        End Try

    End Function


    ''' <summary>
    ''' Unlike the local version, this method has no Try, so connection or query failures reach the
    ''' caller.
    ''' </summary>
    Public Shared Function GetSerialNumberBios_new(Host As String, user As String, password As String, dominio As String)
        Dim objwmi As Object

        objwmi = CreateObject(ur.ux.D, ur.ux.A)
        Dim colitems As Object
        ' WMI does not accept explicit credentials on a local connection, so for the local host
        ' name (compared without regard to case) they are cleared and the plain ConnectServer
        ' branch runs.
        If Dns.GetHostName().ToUpper = Host.ToUpper Then
            user = ur.ux.A
            password = ur.ux.A
        End If
        If user = ur.ux.A Then
            colitems = objwmi.ConnectServer(Host)
        Else
            colitems = objwmi.ConnectServer(Host, ur.ux.bf_3, user, password, ur.ux.e, ur.ux.bg_3 & dominio)
        End If

        Dim oWMIService As String = ur.ux.bh_3
        Dim oItems As Object

        Dim oWMI = GetObject(ur.ux.bi + oWMIService + ur.ux.bj, Nothing)

        oItems = colitems.execQuery(ur.ux.bk_3)
        For Each oItem In oItems
            ' The first item returned decides the result, and later items are never read.
            Return CallByName(oItem, ur.ux.bc_3, CallType.Get).ToString

        Next
        Return ur.ux.A
    End Function

End Class
