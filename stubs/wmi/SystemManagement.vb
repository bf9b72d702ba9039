' Searchers and classes read WmiInstance lists from WmiRepository.Default rather than from the
' Windows WMI service, and wrap each instance as a ManagementObject whose property reads come from
' that instance's Properties dictionary.
Imports WmiStub

' The System.Management members that Searcher calls, served from the described computer (namespace root\cimv2).
Namespace System.Management

    Public Class ManagementException
        Inherits SystemException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ObjectQuery
        Public Property QueryString As String
        Public Sub New()
        End Sub
        Public Sub New(query As String)
            QueryString = query
        End Sub
    End Class

    ''' <summary>A full WQL query, or a class name (then all its instances).</summary>
    Public Class SelectQuery
        Inherits ObjectQuery
        Public Sub New(queryOrClassName As String)
            MyBase.New(If(queryOrClassName.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase),
                          queryOrClassName, "SELECT * FROM " & queryOrClassName))
        End Sub
    End Class

    Public Class ManagementBaseObject
        Implements IDisposable

        Friend ReadOnly Instance As WmiInstance

        Friend Sub New(x As WmiInstance)
            Instance = x
        End Sub

        ''' <summary>Value of a property; a name the class lacks throws, as "Not found" does on Windows.</summary>
        Default Public Property Item(propertyName As String) As Object
            Get
                Dim v As Object = Nothing
                If Instance Is Nothing OrElse Not Instance.Properties.TryGetValue(propertyName, v) Then
                    Throw New ManagementException("Not found")
                End If
                Return v
            End Get
            Set(value As Object)
                Instance.Properties(propertyName) = value
            End Set
        End Property

        Public Function GetPropertyValue(propertyName As String) As Object
            Return Item(propertyName)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObject
        Inherits ManagementBaseObject
        Friend Sub New(x As WmiInstance)
            MyBase.New(x)
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable, IDisposable

        Private ReadOnly _items As List(Of ManagementObject)

        Friend Sub New(instances As IEnumerable(Of WmiInstance))
            _items = instances.Select(Function(x) New ManagementObject(x)).ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Public Property Query As ObjectQuery

        Public Sub New()
        End Sub

        Public Sub New(queryString As String)
            Query = New ObjectQuery(queryString)
        End Sub

        Public Sub New(query As ObjectQuery)
            Me.Query = query
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            ' This always queries root\cimv2, whereas the library's searcher takes its namespace
            ' and machine from a Scope.
            Return New ManagementObjectCollection(WmiRepository.Default.Query("root\cimv2", Query.QueryString))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>A class (path "Class" or "\\server\namespace:Class"); GetInstances lists its instances.</summary>
    Public Class ManagementClass
        Inherits ManagementObject

        Private ReadOnly _ns As String
        Private ReadOnly _class As String

        Public Sub New(path As String)
            ' No instance stands behind this object, so reading any property throws "Not found";
            ' the library's class object gives its definition and system properties such as
            ' __CLASS.
            MyBase.New(Nothing)
            Dim colon = path.LastIndexOf(":"c)
            _ns = If(colon > 0, WmiRepository.NormalizeNamespace(path.Substring(0, colon)), "root\cimv2")
            _class = If(colon > 0, path.Substring(colon + 1), path)
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Return New ManagementObjectCollection(WmiRepository.Default.InstancesOf(_ns, _class))
        End Function

        ''' <summary>Methods of a WMI class run on a Windows host, which this stand-in has not.</summary>
        Public Function InvokeMethod(methodName As String, args As Object()) As Object
            Throw New PlatformNotSupportedException("WMI method " & _class & "." & methodName & " needs a Windows host")
        End Function
    End Class

    ''' <summary>DMTF datetime text (yyyyMMddHHmmss.ffffff+UUU, offset in minutes) to and from local time.</summary>
    Public NotInheritable Class ManagementDateTimeConverter
        Private Sub New()
        End Sub

        Public Shared Function ToDateTime(dmtfDate As String) As DateTime
            ' Any text of 14 or more characters is accepted, and the fraction and offset are
            ' optional; the library throws unless the text is exactly 25 characters long.
            If dmtfDate Is Nothing OrElse dmtfDate.Length < 14 Then Throw New ArgumentOutOfRangeException(NameOf(dmtfDate))
            Dim inv = Globalization.CultureInfo.InvariantCulture
            Dim local = DateTime.ParseExact(dmtfDate.Substring(0, 14), "yyyyMMddHHmmss", inv)
            If dmtfDate.Length >= 21 AndAlso dmtfDate(14) = "."c Then
                Dim micro As Integer
                If Integer.TryParse(dmtfDate.Substring(15, 6), micro) Then local = local.AddTicks(micro * 10L)
            End If
            If dmtfDate.Length >= 25 AndAlso (dmtfDate(21) = "+"c OrElse dmtfDate(21) = "-"c) Then
                Dim offset As Integer
                If Integer.TryParse(dmtfDate.Substring(22, 3), offset) Then
                    If dmtfDate(21) = "-"c Then offset = -offset
                    Dim utc = DateTime.SpecifyKind(local.AddMinutes(-offset), DateTimeKind.Utc)
                    Return utc.ToLocalTime()
                End If
            End If
            Return local
        End Function

        Public Shared Function ToDmtfDateTime([date] As DateTime) As String
            Dim offset = TimeZoneInfo.Local.GetUtcOffset([date])
            Dim minutes = CInt(offset.TotalMinutes)
            Return [date].ToString("yyyyMMddHHmmss.ffffff", Globalization.CultureInfo.InvariantCulture) &
                   If(minutes < 0, "-", "+") & Math.Abs(minutes).ToString("000")
        End Function
    End Class

End Namespace
