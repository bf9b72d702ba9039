Imports System.Management
Imports Microsoft.Win32
Imports CommonLibrary.ITAssetTool.DataType

Partial Public Class Searcher
    Implements IDisposable

#Region "Functions"
    ''' <summary>
    ''' Gathers installed programs from a remote host through late-bound COM calls, using the given
    ''' user, password and domain. It returns a List(Of Software) typed as Object, because the
    ''' function has no As clause. Items are skipped if any property read fails, or if
    ''' AlreadyConteinedSoftware matches them against entries already gathered.
    ''' </summary>
    Public Shared Function GetSoftware_new(ByVal Host As String, ByVal user As String, ByVal password As String, ByVal dominio As String)
        Dim listasoftware As New List(Of Software)
        Dim wmi As Object
        ' The second argument to CreateObject is the server on which the object is created, so
        ' both values from ur.ux decide where and what is instantiated before any host is
        ' contacted.
        wmi = CreateObject(ur.ux.D(), ur.ux.A())
        Dim connectMember As String = ur.ux.d_2()
        ' The member is named at run time by ur.ux.d(), so nothing is checked until this call
        ' runs. The argument order is fixed: host, ur.ux.E(), user, password, ur.ux.e(), then the
        ' domain with ur.ux.F() prepended. For example, dominio "X" becomes ur.ux.F() followed by
        ' "X".
        Dim querydata As Object = CallByName(wmi, connectMember, CallType.Get, Host, ur.ux.E_1(), user, password, ur.ux.e(), ur.ux.F() + dominio)
        Dim objItem As Object
        Dim collection As Object
        ' The result is enumerated below with For Each, so whatever this member returns for
        ' ur.ux.CG() must be a COM enumerable.
        collection = CallByName(querydata, ur.ux.H(), CallType.Get, ur.ux.CG_1())

        ' Each item has its own Try, so one bad item is dropped and the loop moves on to the next.
        For Each objItem In collection
            Try
                Dim uname As String
                ' Each read ends in ToString(), so a property that returns Nothing throws here and
                ' sends the item to the Catch.
                uname = CallByName(objItem, ur.ux.Cg(), CallType.Get).ToString()
                Dim udescription As String
                udescription = CallByName(objItem, ur.ux.Cg(), CallType.Get).ToString()
                Dim uversion As String
                uversion = CallByName(objItem, ur.ux.be_3(), CallType.Get).ToString()
                Dim ueliminar As String
                ueliminar = CallByName(objItem, ur.ux.CH(), CallType.Get).ToString()
                Dim uvalor1 As String
                uvalor1 = CallByName(objItem, ur.ux.bK_2(), CallType.Get).ToString()
                Dim uvalor2 As String
                uvalor2 = CallByName(objItem, ur.ux.bl(), CallType.Get).ToString()
                ' The install-date field is not read from the item; every remote entry gets the
                ' same value from ur.ux.A().
                Dim ufechainstall As String = ur.ux.A()

                If uname IsNot Nothing Then
                    ' The last argument is always 1, in this method and in every local pass of
                    ' GetSoftware.
                    Dim software As New Software(uname, uversion, ueliminar, ufechainstall, 1)
                    If AlreadyConteinedSoftware(listasoftware, software) = False Then
                        listasoftware.Add(software)
                    End If
                End If


            Catch ex As Exception
                ' A failure only writes the value of ur.ux.A() to the console; the item is lost
                ' without any exception reaching the caller.
                Console.WriteLine(ur.ux.A())
            End Try
        Next
        Return listasoftware
    End Function
    ''' <summary>
    ''' Reads the local machine's uninstall entries in several passes into a single list. A system
    ''' query result decides whether the extra 64-bit and per-user passes run first. The 32-bit and
    ''' per-user passes after the If always run. The result is returned as Object.
    ''' </summary>
    Public Shared Function GetSoftware()
        Dim ListaSoftware As New List(Of Software)
        Dim program As Software
        ' Keeps the value from ur.ux.A() if the query below yields no rows, which makes the
        ' comparison on the later If use that default.
        Dim productID = ur.ux.A()
        Dim wmi = New ManagementObjectSearcher(ur.ux.Cc())
        Dim registro As String

        ' Each row overwrites productID, so only the trimmed value from the last row takes part in
        ' the check that follows.
        For Each getsoftwaredata As ManagementObject In wmi.Get()
            productID = Trim(getsoftwaredata(ur.ux.CE()).ToString())
        Next

        ' Only an exact match enters the 64-bit LocalMachine pass, the ur.ux.CL() pass and the
        ' first CurrentUser pass.
        If productID = ur.ux.Ch_2() Then
            registro = ur.ux.CI_1()
            Dim Regkey2 As RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
            Dim Regkey As RegistryKey
            ' A missing path returns Nothing, and the IsNot check below then skips this pass
            ' instead of throwing.
            Using key As RegistryKey = Regkey2.OpenSubKey(registro)
                If key IsNot Nothing Then
                    For Each subKeyName As String In key.GetSubKeyNames()
                        Try
                            ' The parent and child keys are reopened for every value. GetValue
                            ' returns Nothing for an absent value, and then reaches the String by
                            ' implicit conversion.
                            Dim nombre As String = Regkey2.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.Ci())
                            Dim version As String = Regkey2.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.CJ_1())
                            Dim fechainstall As String = Regkey2.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.Cj())
                            Dim eliminar As String = Regkey2.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.CK_1())

                            nombre = TrimNulls(nombre)
                            version = TrimNulls(version)
                            fechainstall = TrimNulls(fechainstall)
                            eliminar = TrimNulls(eliminar)

                            ' For a String, = Nothing is also true for an empty string, so both a
                            ' missing and a blank version get the value from ur.ux.Ck().
                            If version = Nothing Then version = ur.ux.Ck()

                            ' An entry without a name is never added, whatever its other values
                            ' are.
                            If nombre IsNot Nothing Then
                                program = New Software(nombre, version, eliminar, fechainstall, 1)
                                ' The list only grows when AlreadyConteinedSoftware returns False,
                                ' so the first pass that sees a program decides its stored values.
                                If AlreadyConteinedSoftware(ListaSoftware, program) = False Then
                                    ListaSoftware.Add(program)
                                End If

                            End If
                        Catch ex As Exception

                        End Try
                    Next
                End If
            End Using
            Regkey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
            registro = ur.ux.CL()
            ' This outer Try lets a missing ur.ux.CL() key, on which GetSubKeyNames would fail,
            ' end this pass quietly so that the later passes still run.
            Try
                Using key As RegistryKey = Regkey.OpenSubKey(registro)
                    For Each subKeyName As String In key.GetSubKeyNames()
                        Try
                            ' Subkey names and values both come from Regkey's 64-bit view.
                            Dim nombre As Object = Regkey.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.Ci())
                            Dim version As Object = Regkey.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.CJ_1())
                            Dim fechainstall As Object = Regkey.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.Cj())
                            Dim eliminar As Object = Regkey.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.CK_1())
                            nombre = TrimNulls(nombre)
                            version = TrimNulls(version)
                            fechainstall = TrimNulls(fechainstall)
                            eliminar = TrimNulls(eliminar)

                            If version = Nothing Then version = ur.ux.Ck()

                            If nombre IsNot Nothing Then
                                program = New Software(nombre, version, eliminar, fechainstall, 1)

                                If AlreadyConteinedSoftware(ListaSoftware, program) = False Then
                                    ListaSoftware.Add(program)
                                End If

                            End If
                        Catch ex As Exception

                        End Try
                    Next
                End Using
            Catch ex As Exception

            End Try
            registro = ur.ux.CI_1()
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(registro)
                ' TypeOf on Nothing is False, so a CurrentUser hive without this path is skipped.
                If TypeOf key Is Microsoft.Win32.RegistryKey Then
                    For Each subKeyName As String In key.GetSubKeyNames()
                        Try
                            Dim nombre As Object = Registry.CurrentUser.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.Ci())
                            Dim version As Object = Registry.CurrentUser.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.CJ_1())
                            Dim fechainstall As Object = Registry.CurrentUser.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.Cj())
                            Dim eliminar As Object = Registry.CurrentUser.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.CK_1())

                            nombre = TrimNulls(nombre)
                            version = TrimNulls(version)
                            fechainstall = TrimNulls(fechainstall)
                            eliminar = TrimNulls(eliminar)

                            If version = Nothing Then version = ur.ux.Ck()

                            If nombre IsNot Nothing Then
                                program = New Software(nombre, version, eliminar, fechainstall, 1)
                                If AlreadyConteinedSoftware(ListaSoftware, program) = False Then
                                    ListaSoftware.Add(program)
                                End If

                            End If
                        Catch ex As Exception

                        End Try
                    Next
                End If
            End Using
        End If
        ' This pass and the CurrentUser pass after it run whatever the result of the productID
        ' check.
        registro = ur.ux.CI_1()
        Dim Regkey32 As RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
        ' This pass has neither a null check nor an outer Try, so if OpenSubKey returns Nothing,
        ' GetSubKeyNames throws out of GetSoftware and no list is returned.
        Using key As RegistryKey = Regkey32.OpenSubKey(registro)
            For Each subKeyName As String In key.GetSubKeyNames()
                Try
                    ' Values are read through the same 32-bit view as the subkey names.
                    Dim nombre As Object = Regkey32.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.Ci())
                    Dim version As Object = Regkey32.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.CJ_1())
                    Dim fechainstall As Object = Regkey32.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.Cj())
                    Dim eliminar As Object = Regkey32.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.CK_1())

                    nombre = TrimNulls(nombre)
                    version = TrimNulls(version)
                    fechainstall = TrimNulls(fechainstall)
                    eliminar = TrimNulls(eliminar)

                    If version = Nothing Then version = ur.ux.Ck()

                    If nombre IsNot Nothing Then
                        program = New Software(nombre, version, eliminar, fechainstall, 1)
                        If AlreadyConteinedSoftware(ListaSoftware, program) = False Then
                            ListaSoftware.Add(program)
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next
        End Using
        ' When the productID branch ran, this reads the same CurrentUser path a second time. Its
        ' entries are dropped by the AlreadyConteinedSoftware check, leaving only ones the first
        ' pass could not read.
        registro = ur.ux.CI_1()
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(registro)
            If TypeOf key Is Microsoft.Win32.RegistryKey Then
                For Each subKeyName As String In key.GetSubKeyNames()
                    Try
                        Dim nombre As Object = Registry.CurrentUser.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.Ci())
                        Dim version As Object = Registry.CurrentUser.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.CJ_1())
                        Dim fechainstall As Object = Registry.CurrentUser.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.Cj())
                        Dim eliminar As Object = Registry.CurrentUser.OpenSubKey(registro).OpenSubKey(subKeyName).GetValue(ur.ux.CK_1())

                        nombre = TrimNulls(nombre)
                        version = TrimNulls(version)
                        fechainstall = TrimNulls(fechainstall)
                        eliminar = TrimNulls(eliminar)

                        ' version is Object here, so this comparison is late-bound. A match
                        ' substitutes the value from ur.ux.Ck(), as in the other passes.
                        If version = Nothing Then version = ur.ux.Ck()

                        If nombre IsNot Nothing Then
                            program = New Software(nombre, version, eliminar, fechainstall, 1)
                            If AlreadyConteinedSoftware(ListaSoftware, program) = False Then
                                ListaSoftware.Add(program)
                            End If

                        End If
                    Catch ex As Exception

                    End Try
                Next
            End If
        End Using
        ' Entries come out in pass order: the 64-bit, ur.ux.CL() and CurrentUser passes (when they
        ' ran), then the 32-bit pass, then CurrentUser.
        Return ListaSoftware
    End Function

#End Region

End Class
