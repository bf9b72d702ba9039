Imports System.DirectoryServices
Imports System.Management

Partial Public Class Searcher
    Implements IDisposable

    ''' <summary>
    ''' Builds one Computer record for Host from a late-bound searcher object. Each remaining
    ''' constructor slot is filled with the caller's strings, -1, 0 or constants.
    ''' </summary>
    Public Shared Function GetComputer_new(ByVal Host As String, ByVal user As String, ByVal password As String, ByVal dominio As String, WinFirewall As String, Antivirus As String, ByVal Office As String, ByVal resolution As String, ByVal MonitorSize As String, ByVal Notebook As String) As Object

        ' The searcher is created late-bound from the ProgID held in the constant, so every member
        ' call on it below is resolved at run time.
        Dim _searcher = CreateObject(CommonLibrary.ObjConst.ManagementObjectSearcher)

        ' The host name comparison ignores case. When Host names this machine, the credentials are
        ' cleared so the branch below takes the credential-less Get(Host) call.
        If System.Net.Dns.GetHostName().ToUpper() = Host.ToUpper() Then
            user = CommonLibrary.VariousConst.Vuoto
            password = CommonLibrary.VariousConst.Vuoto
        End If

        Dim _computers As Object
        ' An empty user, whether passed in or cleared above, selects the single-argument overload.
        ' Otherwise the domain is appended to the DomTokens prefix to form the authority argument.
        If user = CommonLibrary.VariousConst.Vuoto Then
            _computers = _searcher.Get(Host)

        Else
            _computers = _searcher.Get(Host, CommonLibrary.QueryLanguage.Query_Computersystem, user, password, CommonLibrary.Impersonation.Impersonate, CommonLibrary.ConstTokens.DomTokens & dominio)
        End If

        Dim _founded As Object
        ' Only the collection stored under the Zero key is enumerated. Any other entries returned
        ' by Get are ignored.
        _founded = _computers.Item(CommonLibrary.VariousConst.Zero)

        Dim objComputer As CommonLibrary.ITAssetTool.DataType.Computer = Nothing
        Dim serial As Object

        ' The serial lookup runs after the local-host check, so for this machine it also receives
        ' empty credentials.
        serial = GetSerialNumberBios_new(Host, user, password, dominio)

        ' An empty serial falls back to the host name, so the record never carries a blank serial.
        If serial.ToString.Length = 0 Then
            serial = Host
        End If

        ' Each iteration replaces objComputer, so the last object found wins. If the collection is
        ' empty, Nothing is returned.
        For Each ogg In _founded
            ' TotalPhysicalMemory is divided by 1024 twice and rounded by CInt. For example,
            ' 8589934592 becomes 8192.
            objComputer = New CommonLibrary.ITAssetTool.DataType.Computer(
                Trim(ogg.Name.ToString),
                Trim(ogg.description.ToString),
                Trim(ogg.Domain.ToString),
                Trim(ogg.Manufacturer.ToString),
                Trim(ogg.model.ToString),
                CInt(CDbl(Trim(CStr(ogg.TotalPhysicalMemory))) / 1024.0 / 1024.0).ToString,
                serial.ToString,
                CommonLibrary.VariousConst.Uno,
                WinFirewall,
                Antivirus,
                CommonLibrary.VariousConst.Vuoto,
                CommonLibrary.VariousConst.Vuoto,
                Office,
                resolution,
                -1, -1,
                MonitorSize,
                Notebook,
                -1, -1,
                CommonLibrary.VariousConst.Vuoto,
                CommonLibrary.VariousConst.Vuoto,
                CommonLibrary.VariousConst.Vuoto,
                0, 0
                )
        Next


        Return objComputer

    End Function

    ''' <summary>
    ''' Lists members of local groups whose association instances name this host on both sides. Each
    ''' entry is PartLocalPwr, then the member name, LocalGrpSeparator and the member's domain or
    ''' machine.
    ''' </summary>
    Public Shared Function GetLocalGroupMembers(ByVal host) As List(Of String)
        Dim member As List(Of String) = New List(Of String)
        Dim PartComponent As String = String.Empty
        Dim GroupComponent As String = String.Empty
        Dim PartComponentDomain As String = String.Empty
        Dim PartComponentName As String = String.Empty
        Dim GroupComponentName As String = String.Empty

        Dim GroupComponentSplit As String() = Nothing
        Dim PartComponentSplit As String() = Nothing

        Dim _groups2 As ManagementObjectCollection = Nothing


        ' The untyped parameter is converted once with CStr so the comparisons below are plain
        ' string equality, which is case-sensitive.
        Dim _host = CStr(host)


        Try

            Using _groups As ManagementClass = New ManagementClass(CommonLibrary.WmiConst.GoupToUser)
                ' The collection is kept outside the Using block so the Finally clause can dispose
                ' it even when parsing throws.
                _groups2 = _groups.GetInstances()

                For Each _g As ManagementObject In _groups2
                    PartComponent = CStr(_g(CommonLibrary.VariousConst.Part))
                    GroupComponent = CStr(_g(CommonLibrary.VariousConst.Group))
                    ' Each reference string is split on Virgola. The first two pieces are read,
                    ' and any piece without Uguale is used whole, because IndexOf returns -1 and
                    ' Substring(0) keeps everything.
                    GroupComponentSplit = GroupComponent.Split(CommonLibrary.ConstTokens.Virgola)
                    PartComponentSplit = PartComponent.Split(CommonLibrary.ConstTokens.Virgola)
                    Dim component = GroupComponentSplit(0).Substring(GroupComponentSplit(0).IndexOf(CommonLibrary.ConstTokens.Uguale) + 1).Replace(CommonLibrary.VariousConst.VirgoletteDopp, CommonLibrary.VariousConst.Vuoto)
                    GroupComponentName = PartComponentSplit(0).Substring(PartComponentSplit(0).IndexOf(CommonLibrary.ConstTokens.Uguale) + 1).Replace(CommonLibrary.VariousConst.VirgoletteDopp, CommonLibrary.VariousConst.Vuoto)
                    PartComponentDomain = PartComponentSplit(0).Substring(PartComponentSplit(0).IndexOf(CommonLibrary.ConstTokens.Uguale) + 1).Replace(CommonLibrary.VariousConst.VirgoletteDopp, CommonLibrary.VariousConst.Vuoto)
                    PartComponentName = PartComponentSplit(1).Substring(PartComponentSplit(1).IndexOf(CommonLibrary.ConstTokens.Uguale) + 1).Replace(CommonLibrary.VariousConst.VirgoletteDopp, CommonLibrary.VariousConst.Vuoto)

                    ' A membership is added only when both the first piece of the Part value and
                    ' the first piece of the Group value equal the host. Entries from other
                    ' machines or domains are skipped.
                    If component = _host Then

                        If GroupComponentName = _host Then
                            member.Add(CommonLibrary.VariousConst.PartLocalPwr &
                            PartComponentName &
                            CommonLibrary.VariousConst.LocalGrpSeparator &
                            PartComponentDomain)
                        End If

                    End If

                Next

            End Using

        Catch exception As Exception

            ' Any failure, including an index error when a reference has fewer than two pieces,
            ' propagates to the caller after the Finally block runs.
            Throw exception

        Finally

            If Not (IsNothing(_groups2)) Then _groups2.Dispose()

        End Try


        Return member

    End Function

    ''' <summary>
    ''' Answers SiAdmin or NoAdmin for whether utente_da_verificare appears among the association
    ''' results for host. Credentials are always passed here, with no local-host clearing.
    ''' </summary>
    Public Shared Function GetAdministrators_local(ByVal host As Object, ByVal user As Object, ByVal password As Object, ByVal dominio As Object, utente_da_verificare As Object) As Object

        Dim _searcher = CreateObject(CommonLibrary.ObjConst.ManagementObjectSearcher)
        Dim _computers = _searcher.Get(host, CommonLibrary.QueryLanguage.Query_Computersystem, user, password, CommonLibrary.Impersonation.Impersonate, CommonLibrary.ConstTokens.DomTokens + dominio)

        Dim query As Object
        ' The lookup key is built from the query prefix, host, Doppiaf and a closing double-quote
        ' character.
        query = CommonLibrary.QueryLanguage.Query_GroupToUserLocal & host & CommonLibrary.VariousConst.Doppiaf & """"c
        Dim _computers2 = _computers.Item(query)

        For Each ogg In _computers2

            Dim suddivisione As String() = Split(ogg.PartComponent, CommonLibrary.ConstTokens.Virgola)
            ' The second piece of PartComponent is stripped of double quotes and of PartLocalGrp,
            ' leaving the text that is matched.
            Dim testo = Replace(Replace(suddivisione(1), CommonLibrary.VariousConst.VirgoletteDopp, CommonLibrary.VariousConst.Vuoto), CommonLibrary.VariousConst.PartLocalGrp, CommonLibrary.VariousConst.Vuoto)
            Dim NomeComputer = Replace(Split(suddivisione(0), CommonLibrary.ConstTokens.Uguale)(1), CommonLibrary.VariousConst.VirgoletteDopp, CommonLibrary.VariousConst.Vuoto)

            ' The test is a case-insensitive substring check, so any member text containing the
            ' given name counts. The first hit returns immediately.
            If testo.ToString.ToUpper.Contains(utente_da_verificare.ToString.ToUpper) Then
                Return CommonLibrary.VariousConst.SiAdmin
            End If

        Next
        Return CommonLibrary.VariousConst.NoAdmin

    End Function

    ''' <summary>
    ''' Returns a new entry bound to the Rootdse path. The caller owns it and must dispose it.
    ''' </summary>
    Public Function GetDirectoryEntry() As DirectoryEntry
        Dim root As New DirectoryEntry
        root.Path = CommonLibrary.LdapConst.Rootdse
        Return root
    End Function

    ''' <summary>
    ''' Returns one IATUser per local account found, or an empty list, never Nothing, when there are
    ''' none.
    ''' </summary>
    Public Shared Function GetLocalUser_new(ByVal Host As String, ByVal user As String, ByVal password As String, ByVal dominio As String) As Object

        Dim userp As CommonLibrary.ITAssetTool.DataType.IATUser
        Dim ListP As New List(Of CommonLibrary.ITAssetTool.DataType.IATUser)
        Dim _name As String = CommonLibrary.VariousConst.Vuoto
        Dim _logon As String = CommonLibrary.VariousConst.Vuoto
        Dim _descrip As String = Nothing
        Dim _psw As String = CommonLibrary.VariousConst.Vuoto

        Dim _searcher = CreateObject(CommonLibrary.ObjConst.ManagementObjectSearcher)

        If System.Net.Dns.GetHostName().ToUpper() = Host.ToUpper() Then
            user = CommonLibrary.VariousConst.Vuoto
            password = CommonLibrary.VariousConst.Vuoto
        End If

        Dim _computers As Object
        If user = CommonLibrary.VariousConst.Vuoto Then
            _computers = _searcher.Get(Host)
        Else
            _computers = _searcher.Get(Host, CommonLibrary.QueryLanguage.Query_Computersystem, user, password, CommonLibrary.Impersonation.Impersonate, CommonLibrary.ConstTokens.DomTokens & dominio)
        End If

        Dim founded2 As Object = _computers.Item(CommonLibrary.ObjConst.WinLocalUser)


        If founded2.count <> 0 Then

            For Each objU In founded2
                _name = objU.Name
                _descrip = objU.description
                ' The late-bound property is stored as text. Only a value equal to Uno is replaced
                ' by Password_No_Cambiabile, and any other value is kept as read.
                _logon = objU.PasswordChangeable
                If _logon = CommonLibrary.VariousConst.Uno Then
                    _logon = CommonLibrary.VariousConst.Password_No_Cambiabile
                End If
                ' PasswordRequired equal to Uno maps to Password_Obbligatoria. Every other value
                ' is normalized to Uno.
                _psw = objU.PasswordRequired
                If _psw = CommonLibrary.VariousConst.Uno Then
                    _psw = CommonLibrary.VariousConst.Password_Obbligatoria
                Else
                    _psw = CommonLibrary.VariousConst.Uno
                End If
                userp = New ITAssetTool.DataType.IATUser(0, _name, _descrip, _logon, CommonLibrary.VariousConst.NonDefinito, CommonLibrary.VariousConst.NonDefinito, _psw)

                ListP.Add(userp)
            Next
        End If

        Return ListP

    End Function

    ''' <summary>
    ''' Takes the first local group's related user and adds its directory last-logon value and the
    ''' host's first IPv4 address. Returns Nothing when no name was found.
    ''' </summary>
    Public Shared Function GetUser_new(ByVal Host As String, ByVal user As String, ByVal password As String, ByVal dominio As String) As Object
        Dim _logon As String
        Dim _descrip As String = Nothing
        Dim userp As CommonLibrary.ITAssetTool.DataType.IATUser = Nothing
        Dim _name As String = CommonLibrary.VariousConst.Vuoto
        Dim _psw As String = Nothing

        Dim _searcher = CreateObject(CommonLibrary.ObjConst.ManagementObjectSearcher)

        If System.Net.Dns.GetHostName().ToUpper() = Host.ToUpper() Then
            user = CommonLibrary.VariousConst.Vuoto
            password = CommonLibrary.VariousConst.Vuoto
        End If

        Dim _computers As Object
        If user = CommonLibrary.VariousConst.Vuoto Then
            _computers = _searcher.Get(Host)
        Else
            _computers = _searcher.Get(Host, CommonLibrary.QueryLanguage.Query_Computersystem, user, password, CommonLibrary.Impersonation.Impersonate, CommonLibrary.ConstTokens.DomTokens & dominio)
        End If

        Dim founded2 As Object = _computers.Item(CommonLibrary.ObjConst.WinLocalGroup)

        If founded2.count <> 0 Then
            For Each ogg In founded2
                Dim objU = ogg.GetRelated(CommonLibrary.ObjConst.WinLocalGroupUser).ItemIndex(0)
                _name = objU.Name
                _descrip = objU.description
                ' Exit For limits the lookup to the first group returned.
                Exit For
            Next
        End If

        _logon = CommonLibrary.VariousConst.NonDefinito

        ' Directory errors are swallowed, so _logon stays NonDefinito when the domain is
        ' unreachable or the user has no logon value.
        Try

            Using root As DirectoryEntry = New DirectoryEntry(CommonLibrary.LdapConst.ldap + dominio)

                Dim search As DirectorySearcher = New DirectorySearcher(root)

                search.Filter = CommonLibrary.LdapConst.ldap_UsernameGroup + _name + CommonLibrary.LdapConst.ldap_UsernameGroup_a

                ' Each result overwrites _logon, so with several matches the last one is kept.
                For Each result As SearchResult In search.FindAll()
                    ' The stored value is read as a Windows file time and converted to a local
                    ' DateTime. It then goes through a string and CDate before DateTimeToEpoch.
                    _logon = ManagementDate.DateTimeToEpoch(CDate(DateTime.FromFileTime(result.Properties(CommonLibrary.LdapConst.UltimoLogin)(0).ToString).ToString))
                Next
            End Using

        Catch ex As Exception

        End Try

        Dim Host_ip As String = Nothing

        ' Only the first InterNetwork (IPv4) address is taken. IPv6 entries are skipped.
        For Each ip As Net.IPAddress In Net.Dns.GetHostEntry(Host).AddressList
            If ip.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                Host_ip = ip.ToString
                Exit For
            End If
        Next
        _psw = CommonLibrary.VariousConst.NonDefinito


        If _name.Length > 0 Then
            Dim _enableip As String = CommonLibrary.VariousConst.Falso
            ' _enableip becomes Vero only when the address text contains ConstIP.Esadecimale.
            If Host_ip.Contains(CommonLibrary.ConstIP.Esadecimale) Then
                _enableip = CommonLibrary.VariousConst.Vero
            End If

            ' In this constructor the fourth slot receives _psw, the fifth the IP and the sixth
            ' the logon value. In GetLocalUser_new the fourth slot receives the logon flag.
            userp = New ITAssetTool.DataType.IATUser(0, _name, _descrip, _psw, Host_ip, _logon, _enableip)
        End If

        Return userp

    End Function

    Public Shared Function GetComputerEntry(ByVal Computername As String, ByVal Username As String, ByVal Password As String) As DirectoryEntry
        ' Secure authentication is requested with the supplied credentials against the
        ' CompNamme-prefixed computer path.
        Dim DirEntry As New DirectoryEntry(CommonLibrary.LdapConst.CompNamme & Computername, Username, Password, AuthenticationTypes.Secure)
        ' RefreshCache forces the bind now, so bad credentials or an unreachable computer fail
        ' here rather than at first property use.
        DirEntry.RefreshCache()
        Return DirEntry
    End Function

    Public Shared Function GetGroupByName(ByVal DE As DirectoryEntry, ByVal Groupname As String) As DirectoryEntry
        ' The child is found by name and by the schema class held in LdapConst.Group.
        Return DE.Children.Find(Groupname, CommonLibrary.LdapConst.Group)
    End Function

    Public Shared Function GetGroupMembers(ByVal deGroup As DirectoryEntry) As List(Of DirectoryEntry)
        ' The method named by LdapConst.Member is invoked on the underlying directory object, and
        ' each returned item is wrapped in a new DirectoryEntry that the caller then owns.
        Dim members As IEnumerable = deGroup.Invoke(CommonLibrary.LdapConst.Member, Nothing)
        Dim deMembers As New List(Of DirectoryEntry)

        For Each user In members
            Dim usr As New DirectoryEntry(user)
            deMembers.Add(usr)
        Next

        Return deMembers
    End Function

    Public Shared Function CheckIfUsernameIsInGroup(ByVal deGroup As DirectoryEntry, ByVal Username As String) As Boolean
        ' Names are compared case-insensitively. The result is True only when exactly one member
        ' matches.
        Return (From u In GetGroupMembers(deGroup)
                Where u.Name.ToUpper = Username.ToUpper
                Select u).Count = 1
    End Function

    Public Sub Close()
        Dispose()
    End Sub

    ''' <summary>
    ''' The Disposed flag makes the message print once, whichever path arrives first. The False
    ''' branch is for finalizer calls.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal Disposing As Boolean)

        If Not Me.Disposed Then
            If Disposing Then
                Console.WriteLine(CommonLibrary.VariousConst.DisposeMethodCall)
            Else
                Console.WriteLine(CommonLibrary.VariousConst.FinalizeCall)
            End If

            Me.Disposed = True

        End If

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)

        ' Finalization is suppressed after an explicit dispose, so the finalizer branch does not
        ' run again.
        GC.SuppressFinalize(Me)

    End Sub


End Class
