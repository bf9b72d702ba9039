' Imitates the WMI scripting objects for late-bound callers: a locator hands out a connection to
' one namespace, whose queries run against WmiRepository.Default and come back as a list-backed
' set of dynamic objects.
Imports System.Dynamic
Imports System.Runtime.InteropServices

Namespace WmiStub

    ''' <summary>
    ''' Stand-in for the WMI scripting locator that <c>CreateObject("WbemScripting.SWbemLocator")</c> makes.
    ''' ConnectServer(server, namespace, user, password, locale, authority) connects to the one described
    ''' computer whatever the server name; Get, Wmi and GetPrinter are the names under which Searcher
    ''' (Searcher.ComputerUsersGroups, Searcher.ChassisDisks, Searcher.PrintersVideoShares) calls the same connect.
    ''' </summary>
    <ProgId("WbemScripting.SWbemLocator")>
    <ComVisible(True)>
    Public Class SWbemLocator

        Public Function ConnectServer(Optional strServer As Object = Nothing, Optional strNamespace As Object = Nothing,
                                      Optional strUser As Object = Nothing, Optional strPassword As Object = Nothing,
                                      Optional strLocale As Object = Nothing, Optional strAuthority As Object = Nothing,
                                      Optional iSecurityFlags As Object = Nothing, Optional objWbemNamedValueSet As Object = Nothing) As SWbemServices
            ' Server, user, password and authority are ignored, so every call reaches the data
            ' file's one computer; the real ConnectServer connects to the named computer with
            ' those credentials.
            Dim ns = If(TypeOf strNamespace Is String AndAlso CStr(strNamespace).Length > 0, CStr(strNamespace), "root\cimv2")
            Return New SWbemServices(WmiRepository.NormalizeNamespace(ns))
        End Function

        Public Function [Get](Optional strServer As Object = Nothing, Optional strNamespace As Object = Nothing,
                              Optional strUser As Object = Nothing, Optional strPassword As Object = Nothing,
                              Optional strLocale As Object = Nothing, Optional strAuthority As Object = Nothing) As SWbemServices
            Return ConnectServer(strServer, strNamespace, strUser, strPassword, strLocale, strAuthority)
        End Function

        Public Function Wmi(Optional strServer As Object = Nothing, Optional strNamespace As Object = Nothing,
                            Optional strUser As Object = Nothing, Optional strPassword As Object = Nothing,
                            Optional strLocale As Object = Nothing, Optional strAuthority As Object = Nothing) As SWbemServices
            Return ConnectServer(strServer, strNamespace, strUser, strPassword, strLocale, strAuthority)
        End Function

        Public Function GetPrinter(Optional strServer As Object = Nothing, Optional strNamespace As Object = Nothing,
                                   Optional strUser As Object = Nothing, Optional strPassword As Object = Nothing,
                                   Optional strLocale As Object = Nothing, Optional strAuthority As Object = Nothing) As SWbemServices
            Return ConnectServer(strServer, strNamespace, strUser, strPassword, strLocale, strAuthority)
        End Function

    End Class

    ''' <summary>
    ''' A connection to one namespace: ExecQuery(WQL), InstancesOf(class), Get(object path). Item(WQL) and
    ''' Instances_(class or object path) are the names under which Searcher.ComputerUsersGroups and Searcher.PrintersVideoShares call the same.
    ''' </summary>
    Public Class SWbemServices
        Public ReadOnly Property [Namespace] As String

        Public Sub New(ns As String)
            [Namespace] = ns
        End Sub

        Public Function ExecQuery(strQuery As Object, Optional strQueryLanguage As Object = Nothing, Optional iFlags As Object = Nothing, Optional objWbemNamedValueSet As Object = Nothing) As SWbemObjectSet
            Return New SWbemObjectSet(WmiRepository.Default.Query([Namespace], CStr(strQuery)))
        End Function

        Public Function Item(strQuery As Object) As SWbemObjectSet
            Return ExecQuery(strQuery)
        End Function

        Public Function InstancesOf(strClass As Object, Optional iFlags As Object = Nothing, Optional objWbemNamedValueSet As Object = Nothing) As SWbemObjectSet
            Return Instances_(strClass)
        End Function

        Public Function Instances_(strPath As Object) As SWbemObjectSet
            Dim q = WqlQuery.FromPath(CStr(strPath))
            Return New SWbemObjectSet(WmiRepository.Default.InstancesOf([Namespace], q.ClassName).Where(Function(x) q.Matches(x)).ToList())
        End Function

        Public Function [Get](Optional strObjectPath As Object = Nothing, Optional iFlags As Object = Nothing, Optional objWbemNamedValueSet As Object = Nothing) As Object
            Dim found = Instances_(strObjectPath)
            If found.Count = 0 Then Throw New COMException("Not found", &H80041002)
            Return found.ItemIndex(0)
        End Function
    End Class

    ''' <summary>Result of a query: enumerable, with Count and ItemIndex.</summary>
    Public Class SWbemObjectSet
        Implements IEnumerable

        Private ReadOnly _items As List(Of SWbemObject)

        Public Sub New(instances As IEnumerable(Of WmiInstance))
            _items = instances.Select(Function(x) New SWbemObject(x)).ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function ItemIndex(lIndex As Integer) As SWbemObject
            Return _items(lIndex)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' One instance, read late-bound: every property of the instance is a member (obj.Name, obj.Name(),
    ''' CallByName(obj, "Name", ...)); a NULL property reads as DBNull (as through COM); a property the
    ''' instance lacks fails as on Windows. GetRelated(class)
    ''' follows the association instances (such as Win32_GroupUser) that point at this instance.
    ''' </summary>
    Public Class SWbemObject
        Inherits DynamicObject

        Friend ReadOnly Instance As WmiInstance

        Public Sub New(x As WmiInstance)
            Instance = x
        End Sub

        ''' <summary>
        ''' Only the instance's own properties are members here; the real SWbemObject also offers
        ''' Path_, Properties_, Methods_ and its other underscore-ending members, which fail on this
        ''' object.
        ''' </summary>
        Public Overrides Function TryGetMember(binder As GetMemberBinder, ByRef result As Object) As Boolean
            If Not Instance.Properties.TryGetValue(binder.Name, result) Then Return False
            ' A NULL property reaches a late-bound caller through COM as DBNull, not Nothing.
            If result Is Nothing Then result = DBNull.Value
            Return True
        End Function

        Public Overrides Function TryInvokeMember(binder As InvokeMemberBinder, args() As Object, ByRef result As Object) As Boolean
            If String.Equals(binder.Name, "GetRelated", StringComparison.OrdinalIgnoreCase) Then
                ' The first argument is taken as the result class, whereas the real GetRelated
                ' takes the association class first and the result class second; its other
                ' parameters are not handled here.
                result = GetRelated(If(args.Length > 0, CStr(args(0)), Nothing))
                Return True
            End If
            If args.Length = 0 AndAlso Instance.Properties.TryGetValue(binder.Name, result) Then
                If result Is Nothing Then result = DBNull.Value
                Return True
            End If
            Return False
        End Function

        Public Overrides Function GetDynamicMemberNames() As IEnumerable(Of String)
            Return Instance.Properties.Keys
        End Function

        Public Function GetRelated(Optional strResultClass As String = Nothing) As SWbemObjectSet
            Dim repo = WmiRepository.Default
            Dim related As New List(Of WmiInstance)
            For Each assoc In repo.InstancesOf(Instance.Namespace, "*", True)
                Dim pointsHere = assoc.Properties.Values.OfType(Of String)().Any(Function(v) IsPathTo(v, Instance))
                If Not pointsHere Then Continue For
                For Each v In assoc.Properties.Values.OfType(Of String)()
                    If Not LooksLikePath(v) OrElse IsPathTo(v, Instance) Then Continue For
                    Dim q = WqlQuery.FromPath(v)
                    If strResultClass IsNot Nothing AndAlso Not String.Equals(q.ClassName, strResultClass, StringComparison.OrdinalIgnoreCase) Then Continue For
                    related.AddRange(repo.InstancesOf(Instance.Namespace, q.ClassName).Where(Function(x) q.Matches(x) AndAlso Not related.Contains(x)))
                Next
            Next
            Return New SWbemObjectSet(related)
        End Function

        Private Shared Function LooksLikePath(v As String) As Boolean
            Return v.IndexOf("."c) > 0 AndAlso v.IndexOf("="c) > 0 AndAlso (v.StartsWith("\\") OrElse v.IndexOf(":"c) > 0 OrElse Char.IsLetter(v(0)))
        End Function

        Private Shared Function IsPathTo(v As String, x As WmiInstance) As Boolean
            If Not LooksLikePath(v) Then Return False
            Try
                Dim q = WqlQuery.FromPath(v)
                Return String.Equals(q.ClassName, x.ClassName, StringComparison.OrdinalIgnoreCase) AndAlso q.Matches(x)
            Catch
                Return False
            End Try
        End Function
    End Class

End Namespace
