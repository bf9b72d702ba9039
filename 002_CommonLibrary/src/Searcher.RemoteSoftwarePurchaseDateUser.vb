Imports System.Net
Imports CommonLibrary.ITAssetTool.DataType

Imports Microsoft.Win32
Partial Public Class Searcher
    Implements IDisposable


    ''' <summary>
    ''' Builds a list of installed programs on Host by reading up to four uninstall registry
    ''' locations under an impersonated logon. A WMI query decides whether the three 64-bit scans
    ''' run. The 32-bit HKLM scan always runs last. An entry is added only when
    ''' AlreadyConteinedSoftware does not already report it, and existing entries are never
    ''' replaced. So when a program appears in several locations, the values from the earliest scan
    ''' that found it are kept.
    ''' </summary>
    Public Shared Function GetSoftware_new2(Host As String, user As String, password As String, dominio As String)

        Dim items As New List(Of Software)
        Dim program As Software
        Dim Oper As String = ux.A
        Dim strValueDisplayversion As String

        Dim Obj As Object = CreateObject(ux.D, ux.A)
        Dim u As String
        Dim p As String
        ' u and p keep the caller's credentials before the local-host check below blanks user and
        ' password. LogonUser always receives these originals, so registry reads run as the
        ' supplied account even when the WMI connection is made without credentials.
        u = user
        p = password

        ' The host name check is case-insensitive. For the local machine, user becomes ux.A, which
        ' selects the ConnectServer call that passes no credentials.
        If Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = ux.A
            password = ux.A
        End If
        Dim objectoWMI
        If user = ux.A Then
            objectoWMI = Obj.ConnectServer(Host)
        Else
            ' For a remote host the domain is passed with the ux.F prefix, and user and password
            ' are the values supplied by the caller.
            objectoWMI = Obj.ConnectServer(Host, ux.E_1, user, password, ux.e, ux.F + dominio)
        End If


        ' Token receives the handle filled by LogonUser and backs impersonatedUser for every Using
        ' block below. Both are released at the end of the method. When the logon fails (no or
        ' wrong credentials), impersonatedUser is the caller's own identity.
        Dim Token As New IntPtr(0)
        Dim logon As Boolean = LogonUser(u, dominio, p, 9, 3, Token)
        Dim impersonatedUser = If(logon, New System.Security.Principal.WindowsIdentity(Token), System.Security.Principal.WindowsIdentity.GetCurrent())
        ' Only the PrivilegeValue of the last returned row survives the loop. If no rows come
        ' back, Oper keeps its initial ux.A and the three 64-bit scans are skipped.
        Dim RItems = objectoWMI.ExecQuery(ux.Cl_2)

        For Each r In RItems
            Oper = Trim(r.PrivilegeValue.ToString)
        Next

        ' Only a match with ux.Ch enables the 64-bit HKLM and HKCU scans. The 32-bit scan after
        ' this If runs in every case.
        If Oper = ux.Ch_2 Then
            ' Each Using block impersonates for its own duration and reverts when it ends, so
            ' every OpenRemoteBaseKey and value read inside runs under the logon token.
            Using (impersonatedUser.Impersonate)
                Try

                    ' The outer Try of this first scan swallows any failure opening the remote
                    ' hive or key. An unreachable 64-bit view therefore adds nothing, and the
                    ' method carries on to the next scan.
                    Dim rk As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Host, RegistryView.Registry64)

                    strValueDisplayversion = ux.CI_1
                    Using regKey = rk.OpenSubKey(strValueDisplayversion)

                        If Not regKey Is Nothing Then
                            For Each subKeyName In regKey.GetSubKeyNames

                                Try
                                    ' The name starts as ux.Cm and its read has its own Try, so a
                                    ' failure reading the name keeps that default instead of
                                    ' aborting the whole subkey.
                                    Dim tmpName As String = ux.Cm
                                    Try
                                        tmpName = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Ci)
                                    Catch exc As Exception
                                    End Try

                                    ' Every value read reopens the uninstall key and the subkey
                                    ' from rk. The uninstall command and publisher stay ux.A when
                                    ' their value is absent.
                                    Dim tmpVersion As String = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CJ_1)
                                    Dim tmpUninstall As String = ux.A
                                    If Not rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Cj) Is Nothing Then tmpUninstall = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Cj)
                                    Dim tmpPublisher As String = ux.A
                                    If Not rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CK_1) Is Nothing Then tmpPublisher = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CK_1)
                                    tmpName = TrimNulls(tmpName)
                                    tmpVersion = TrimNulls(tmpVersion)
                                    tmpUninstall = TrimNulls(tmpUninstall)
                                    tmpPublisher = TrimNulls(tmpPublisher)

                                    ' An entry is skipped only when its version is Nothing and its
                                    ' publisher equals ux.A. In Visual Basic, = Nothing also
                                    ' matches an empty string. So an empty version passes this
                                    ' test and is then replaced with ux.Ck below, and a missing
                                    ' version with a real publisher also becomes ux.Ck.
                                    If tmpVersion Is Nothing And tmpPublisher = ux.A Then
                                        'Skip it
                                    Else
                                        If tmpVersion = Nothing Then
                                            tmpVersion = ux.Ck
                                        End If
                                        'Add row
                                        If Not tmpName Is Nothing Then

                                            ' Entries whose name is Nothing are dropped even when
                                            ' they have a version or publisher.
                                            program = New Software(tmpName.ToString, tmpVersion.ToString, tmpPublisher, tmpUninstall, 1)
                                            If AlreadyConteinedSoftware(items, program) = False Then
                                                items.Add(program)
                                            End If

                                        End If

                                    End If
                                Catch ex As Exception
                                    ' An exception for any one subkey skips only that subkey; the
                                    ' entries gathered so far are kept.
                                    Console.WriteLine(ex.ToString)
                                End Try
                            Next
                        End If

                    End Using
                Catch ex As Exception
                End Try

            End Using

            ' This second 64-bit HKLM scan reads key ux.CL. As in the first scan, a failure
            ' opening the key ends only this scan, and the first scan's entries are kept.
            Using (impersonatedUser.Impersonate)

                Dim rk As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Host, RegistryView.Registry64)
                strValueDisplayversion = ux.CL
                Try
                    Using regKey = rk.OpenSubKey(strValueDisplayversion)
                        For Each subKeyName In regKey.GetSubKeyNames
                            Try
                                ' Here the name has no separate Try or default, so a failing read
                                ' lands in the per-subkey Catch and empties the result.
                                Dim tmpName = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Ci)
                                Dim tmpVersion = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CJ_1)
                                Dim tmpUninstall As String = ux.A
                                If Not rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Cj) Is Nothing Then tmpUninstall = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Cj)

                                Dim tmpPublisher As String = ux.A
                                If Not rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CK_1) Is Nothing Then tmpPublisher = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CK_1)
                                tmpName = TrimNulls(tmpName)
                                tmpVersion = TrimNulls(tmpVersion)
                                tmpUninstall = TrimNulls(tmpUninstall)
                                tmpPublisher = TrimNulls(tmpPublisher)
                                If tmpVersion Is Nothing And tmpPublisher = ux.A Then
                                    'Skip it
                                Else
                                    If tmpVersion = Nothing Then
                                        tmpVersion = ux.Ck
                                    End If
                                    'Add row
                                    If Not tmpName Is Nothing Then

                                        program = New Software(tmpName.ToString, tmpVersion.ToString, tmpPublisher.ToString, tmpUninstall, 1)
                                        If AlreadyConteinedSoftware(items, program) = False Then
                                            items.Add(program)
                                        End If

                                    End If

                                End If
                            Catch ex As Exception
                                Console.WriteLine(ex.ToString)
                            End Try

                        Next
                    End Using
                Catch ex As Exception
                End Try
            End Using

            Using (impersonatedUser.Impersonate)
                Try

                    ' This third scan reads the remote current-user hive through the 64-bit view. As
                    ' in the first scan, a failure opening it (a remote current-user hive is not
                    ' served) is swallowed and the method carries on to the next scan.
                    Dim rk As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.CurrentUser, Host, RegistryView.Registry64)
                    strValueDisplayversion = ux.CI_1

                    Using regKey = rk.OpenSubKey(strValueDisplayversion)


                        ' TypeOf ... Is evaluates to False for Nothing, so a missing key skips the
                        ' loop instead of throwing.
                        If TypeOf regKey Is RegistryKey Then
                            For Each subKeyName In regKey.GetSubKeyNames
                                Try
                                    Dim tmpName = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Ci)
                                    Dim tmpVersion = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CJ_1)
                                    Dim tmpUninstall As String = ux.A
                                    If Not rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Cj) Is Nothing Then tmpUninstall = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Cj)
                                    Dim tmpPublisher As String = ux.A
                                    If Not rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CK_1) Is Nothing Then tmpPublisher = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CK_1)
                                    tmpName = TrimNulls(tmpName)
                                    tmpVersion = TrimNulls(tmpVersion)
                                    tmpUninstall = TrimNulls(tmpUninstall)
                                    tmpPublisher = TrimNulls(tmpPublisher)
                                    If tmpVersion Is Nothing And tmpPublisher = ux.A Then
                                        'Skip it
                                    Else
                                        If tmpVersion = Nothing Then
                                            tmpVersion = ux.Ck
                                        End If
                                        'Add row
                                        If Not tmpName Is Nothing Then

                                            program = New Software(tmpName, tmpVersion, tmpPublisher, tmpUninstall, 1)
                                            If AlreadyConteinedSoftware(items, program) = False Then
                                                items.Add(program)
                                            End If

                                        End If

                                    End If
                                Catch ex As Exception
                                    ' Unlike the two HKLM scans above, a failure here is not logged;
                                    ' only that subkey is skipped.
                                End Try


                            Next
                        End If

                    End Using
                Catch ex As Exception
                End Try
            End Using
        End If

        ' This scan runs regardless of Oper, so a host where the WMI check does not match still
        ' reports programs registered in the 32-bit HKLM view.
        Using (impersonatedUser.Impersonate)
            '2
            Dim rk As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Host, RegistryView.Registry32)
            strValueDisplayversion = ux.CI_1

            Using regKey = rk.OpenSubKey(strValueDisplayversion)
                For Each subKeyName In regKey.GetSubKeyNames
                    Try
                        Dim tmpName = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Ci)
                        Dim tmpVersion = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CJ_1)
                        Dim tmpUninstall As String = ux.A
                        If Not rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Cj) Is Nothing Then tmpUninstall = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.Cj)
                        Dim tmpPublisher As String = ux.A
                        If Not rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CK_1) Is Nothing Then tmpPublisher = rk.OpenSubKey(strValueDisplayversion).OpenSubKey(subKeyName).GetValue(ux.CK_1)
                        tmpName = TrimNulls(tmpName)
                        tmpVersion = TrimNulls(tmpVersion)
                        tmpUninstall = TrimNulls(tmpUninstall)
                        tmpPublisher = TrimNulls(tmpPublisher)
                        If tmpVersion Is Nothing And tmpPublisher = ux.A Then
                            'Skip it
                        Else
                            If tmpVersion = Nothing Then
                                tmpVersion = ux.Ck
                            End If
                            'Add row
                            If Not tmpName Is Nothing Then

                                program = New Software(tmpName, tmpVersion, tmpPublisher, tmpUninstall, 1)
                                If AlreadyConteinedSoftware(items, program) = False Then
                                    items.Add(program)
                                End If

                            End If

                        End If

                    Catch ex As Exception
                    End Try



                Next

            End Using

        End Using

        ' This releases the logon handle and the identity built on it. It is reached unless a scan
        ' throws out of the method.
        CloseHandle(Token)
        impersonatedUser.Dispose()

        Return items

    End Function

    ''' <summary>
    ''' Reads the date value locally with no credentials. v is a String, so v &gt; 0 and tmp &lt; v
    ''' compare it numerically through late conversion, and the Return converts it to Integer.
    ''' </summary>
    Public Shared Function GetPurchaseDate() As Integer
        Dim k As String
        Dim v As String
        v = 0

        Dim rk As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)

        k = ux.CN_1
        Using regKey = rk.OpenSubKey(k)


            If Not regKey Is Nothing Then
                v = regKey.GetValue(ux.Cn)
            End If

        End Using

        ' A positive value from the 32-bit view is returned at once. Otherwise the same key is
        ' read through the 64-bit view, and then the subkeys of ux.CO are examined.
        If v > 0 Then
            Return v
        Else


            rk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)


            Using regKey = rk.OpenSubKey(k)


                If Not regKey Is Nothing Then
                    v = regKey.GetValue(ux.Cn)
                End If

            End Using

            rk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
            k = ux.CO

            Using regKey = rk.OpenSubKey(k)
                If Not regKey Is Nothing Then
                    For Each subKeyName In regKey.GetSubKeyNames

                        ' Only subkeys whose names begin with ux.Co are considered. Their full
                        ' path is built as k & ux.CP & subKeyName and opened from rk.
                        If subKeyName.ToString.StartsWith(ux.Co_2) Then

                            Dim tmp = rk.OpenSubKey(k & ux.CP & subKeyName).GetValue(ux.Cn)

                            ' tmp replaces v only when v is already positive and tmp is smaller,
                            ' so subkeys can lower a found value but never supply one. With v =
                            ' 500 and subkeys holding 700 and 300, v ends as 300. With v = 0, it
                            ' stays 0.
                            If v > 0 And tmp < v Then v = tmp

                        End If

                    Next
                End If
            End Using

            Return v

        End If


    End Function
    ''' <summary>
    ''' Remote form of the lookup, using only the 64-bit view and running under an impersonated
    ''' logon with the supplied credentials. Both stages swallow exceptions, so a failed first read
    ''' leaves v at 0 and a failed subkey scan keeps whatever v held.
    ''' </summary>
    Public Shared Function GetPurchaseDate_new(Host As String, user As String, password As String, dominio As String) As Integer
        Dim Obj As Object = CreateObject(ux.D, ux.A)
        Dim k As String
        Dim u As String
        Dim p As String
        u = user
        p = password

        If Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = ux.A
            password = ux.A
        End If
        Dim Token As New IntPtr(0)
        ' As in GetSoftware_new2, LogonUser receives the original u and p, not the possibly
        ' blanked user and password. When the logon fails, the caller's own identity is used.
        Dim logon As Boolean = LogonUser(u, dominio, p, 9, 3, Token)
        Dim impersonatedUser = If(logon, New System.Security.Principal.WindowsIdentity(Token), System.Security.Principal.WindowsIdentity.GetCurrent())

        Dim v As String
        v = 0

        Using (impersonatedUser.Impersonate)
            Try
                Dim rk As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Host, RegistryView.Registry64)

                k = ux.CN_1
                Using regKey = rk.OpenSubKey(k)


                    If Not regKey Is Nothing Then
                        ' The value is read through a newly opened key from rk rather than through
                        ' regKey, but from the same path k.
                        v = rk.OpenSubKey(k).GetValue(ux.Cn)
                    End If

                End Using
            Catch ex As Exception
            End Try
        End Using

        Using (impersonatedUser.Impersonate)
            Try
                Dim rk As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Host, RegistryView.Registry64)
                k = ux.CO

                Using regKey = rk.OpenSubKey(k)
                    If Not regKey Is Nothing Then
                        For Each subKeyName In regKey.GetSubKeyNames

                            If subKeyName.ToString.StartsWith(ux.Co_2) Then

                                Dim tmp = rk.OpenSubKey(k & ux.CP & subKeyName).GetValue(ux.Cn)

                                ' This is the same rule as the local version: subkeys only lower a
                                ' value that is already positive.
                                If v > 0 And tmp < v Then v = tmp

                            End If

                        Next
                    End If
                End Using
            Catch ex As Exception

            End Try
        End Using

        CloseHandle(Token)
        impersonatedUser.Dispose()

        Return v


    End Function

    ''' <summary>
    ''' Reads only the ux.Cn value under ux.CN on the remote 64-bit view, without the subkey scan.
    ''' It returns 0 when the key is missing or the read throws.
    ''' </summary>
    Public Shared Function GetPurchaseDate_new_old(Host As String, user As String, password As String, dominio As String) As Integer
        Dim Obj As Object = CreateObject(ux.D, ux.A)
        Dim k As String
        Dim u As String
        Dim p As String
        u = user
        p = password

        If Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = ux.A
            password = ux.A
        End If
        Dim Token As New IntPtr(0)
        Dim logon As Boolean = LogonUser(u, dominio, p, 9, 3, Token)
        Dim impersonatedUser = If(logon, New System.Security.Principal.WindowsIdentity(Token), System.Security.Principal.WindowsIdentity.GetCurrent())

        Dim v As String
        v = 0


        Using (impersonatedUser.Impersonate)
            Try
                Dim rk As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Host, RegistryView.Registry64)

                k = ux.CN_1
                Using regKey = rk.OpenSubKey(k)


                    If Not regKey Is Nothing Then
                        v = rk.OpenSubKey(k).GetValue(ux.Cn)
                    End If

                End Using
            Catch ex As Exception
            End Try

        End Using

        CloseHandle(Token)
        impersonatedUser.Dispose()

        Return v
    End Function
    ''' <summary>
    ''' Maps the current Windows identity to a single ux value by testing built-in roles in a fixed
    ''' order and returning the first match. An account in both Administrators and Users therefore
    ''' gets ux.Cp. It returns ux.CT when no role matches or a check throws. The result is typed
    ''' Object because there is no As clause.
    ''' </summary>
    Private Shared Function GetCurrentPrivileges()
        Try

            ' WindowsIdentity.GetCurrent returns the impersonated identity if the calling thread
            ' is impersonating, otherwise the process account. So the role depends on where this
            ' is called from.
            Dim identity As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()
            Dim principal As System.Security.Principal.WindowsPrincipal = New System.Security.Principal.WindowsPrincipal(identity)


            If principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator) Then
                Return ux.Cp_2
            ElseIf principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.User) Then
                Return ux.bZ
            ElseIf principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Guest) Then
                Return ux.CQ
            ElseIf principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.PowerUser) Then
                Return ux.Cq_2
            ElseIf principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.AccountOperator) Then
                Return ux.CR
            ElseIf principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.BackupOperator) Then
                Return ux.Cr_2
            ElseIf principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.PrintOperator) Then
                Return ux.CS
            ElseIf principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Replicator) Then
                Return ux.Cs_2
            End If
        Catch ex As Exception

        End Try

        Return ux.CT_1

    End Function

    ''' <summary>
    ''' Describes the local machine only, never a remote Host. UserName comes from a WMI query, user
    ''' from My.User.Name, the role from GetCurrentPrivileges and the address from local DNS. All of
    ''' these are combined into one IATUser.
    ''' </summary>
    Public Shared Function GetUser()


        Dim UserName As String = Nothing, UserRole As String = Nothing
        Dim objSearcher As New System.Management.ManagementObjectSearcher(ux.Cc)


        For Each queryObj As System.Management.ManagementObject In objSearcher.Get


            ' When the query returns several rows, UserName holds the ux.Ct property of the last
            ' one.
            UserName = queryObj.Item(ux.Ct).ToString


        Next


        UserRole = GetCurrentPrivileges.ToString

        Dim StrAddress As String = Nothing


        ' Addresses are resolved for the local host name, and the loop keeps the first
        ' InterNetwork entry, skipping any IPv6 addresses listed before it.
        For Each address In Dns.GetHostEntry(Dns.GetHostName).AddressList

            ' Stop working after the first IPv4 address 
            If address.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                StrAddress = address.ToString
                Exit For
            End If
        Next

        Dim user As String = My.User.Name
        ' isdomainusr is declared String, so False and True become the text False and True before
        ' being passed to IATUser. The flag depends only on whether the address text contains
        ' ux.f.
        Dim isdomainusr As String = False
        If StrAddress.Contains(ux.f_2) Then
            isdomainusr = True
        End If
        ' When My.User.Name yields an empty name, Environment.UserName is used instead, so user is
        ' filled even without a configured principal.
        If (user.Length = 0) Then
            user = Environment.UserName
        End If
        Return New IATUser(0, user, UserName, UserRole, StrAddress, ux.Ck, isdomainusr)

    End Function
End Class
