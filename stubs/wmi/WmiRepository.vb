' Loads the WMI instances that the imitated scripting objects read, keeps them in a shared
' Default, and filters them by namespace and class. The file is DataFile if that is set, else the
' path in the WMI_STUB_DATA environment variable, else wmi-computer.txt beside the assembly. A
' missing file gives an empty repository. Default loads only once, so a new DataFile takes effect
' only after Reset. Property lines attach to the most recent section header, and lines before any
' header or without a key before '=' are skipped. Namespaces are compared after
' NormalizeNamespace, which turns slashes into backslashes, trims outer backslashes and drops any
' host part before root.
Imports System.IO
Imports System.Text

Namespace WmiStub

    ''' <summary>
    ''' The one computer that the stand-in serves: WMI instances read from a data file. Each section
    ''' <c>[namespace:Class]</c> starts one instance; the lines below it are <c>Property[:type] = value</c>.
    ''' Types: string (default), int, uint64, double, bool, date, and arrays of them (<c>string[]</c>, ...)
    ''' whose items are separated by <c>|</c>. Escapes in values: \r \n \t \\ \|. Lines starting with # are comments.
    ''' </summary>
    Public NotInheritable Class WmiRepository

        Private Shared _default As WmiRepository
        Private ReadOnly _instances As New List(Of WmiInstance)

        Public Shared Property DataFile As String

        Public Shared ReadOnly Property [Default] As WmiRepository
            Get
                If _default Is Nothing Then _default = Load(ResolveDataFile())
                Return _default
            End Get
        End Property

        ''' <summary>Drops the loaded data so that the next use reads the data file again.</summary>
        Public Shared Sub Reset()
            _default = Nothing
        End Sub

        Private Shared Function ResolveDataFile() As String
            If Not String.IsNullOrEmpty(DataFile) Then Return DataFile
            Dim env = Environment.GetEnvironmentVariable("WMI_STUB_DATA")
            If Not String.IsNullOrEmpty(env) Then Return env
            Dim beside = Path.Combine(Path.GetDirectoryName(GetType(WmiRepository).Assembly.Location), "wmi-computer.txt")
            Return beside
        End Function

        Public Shared Function Load(file As String) As WmiRepository
            Dim repo As New WmiRepository()
            If Not IO.File.Exists(file) Then Return repo
            Dim current As WmiInstance = Nothing
            For Each raw In IO.File.ReadAllLines(file)
                Dim line = raw.Trim()
                If line.Length = 0 OrElse line.StartsWith("#") Then Continue For
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    Dim head = line.Substring(1, line.Length - 2)
                    Dim colon = head.LastIndexOf(":"c)
                    Dim ns = If(colon > 0, head.Substring(0, colon), "root\cimv2")
                    Dim cls = If(colon > 0, head.Substring(colon + 1), head)
                    current = New WmiInstance(ns.Trim(), cls.Trim())
                    repo._instances.Add(current)
                    Continue For
                End If
                If current Is Nothing Then Continue For
                Dim eq = line.IndexOf("="c)
                If eq <= 0 Then Continue For
                Dim key = line.Substring(0, eq).Trim()
                Dim text = line.Substring(eq + 1).Trim()
                Dim type = "string"
                Dim tc = key.IndexOf(":"c)
                If tc > 0 Then
                    type = key.Substring(tc + 1).Trim().ToLowerInvariant()
                    key = key.Substring(0, tc).Trim()
                End If
                current.Properties(key) = ParseValue(type, text)
            Next
            Return repo
        End Function

        Private Shared Function ParseValue(type As String, text As String) As Object
            If type.EndsWith("[]") Then
                Dim itemType = type.Substring(0, type.Length - 2)
                Dim parts = SplitItems(text)
                Select Case itemType
                    Case "int" : Return parts.Select(Function(p) CInt(ParseScalar("int", p))).ToArray()
                    Case "uint64" : Return parts.Select(Function(p) CULng(ParseScalar("uint64", p))).ToArray()
                    Case "byte" : Return parts.Select(Function(p) CByte(ParseScalar("int", p))).ToArray()
                    Case "ushort", "uint16" : Return parts.Select(Function(p) CUShort(ParseScalar("int", p))).ToArray()
                    Case Else : Return parts.Select(Function(p) CStr(ParseScalar(itemType, p))).ToArray()
                End Select
            End If
            If type = "null" Then Return Nothing
            Return ParseScalar(type, Unescape(text))
        End Function

        Private Shared Function SplitItems(text As String) As List(Of String)
            Dim items As New List(Of String)
            If text.Length = 0 Then Return items
            Dim sb As New StringBuilder()
            Dim i = 0
            While i < text.Length
                Dim c = text(i)
                If c = "\"c AndAlso i + 1 < text.Length AndAlso text(i + 1) = "|"c Then
                    sb.Append("|"c) : i += 2 : Continue While
                End If
                If c = "|"c Then
                    items.Add(Unescape(sb.ToString().Trim())) : sb.Clear()
                Else
                    sb.Append(c)
                End If
                i += 1
            End While
            items.Add(Unescape(sb.ToString().Trim()))
            Return items
        End Function

        Private Shared Function Unescape(s As String) As String
            If s.IndexOf("\"c) < 0 Then Return s
            Dim sb As New StringBuilder()
            Dim i = 0
            While i < s.Length
                If s(i) = "\"c AndAlso i + 1 < s.Length Then
                    Select Case s(i + 1)
                        Case "r"c : sb.Append(vbCr) : i += 2 : Continue While
                        Case "n"c : sb.Append(vbLf) : i += 2 : Continue While
                        Case "t"c : sb.Append(vbTab) : i += 2 : Continue While
                        Case "\"c : sb.Append("\"c) : i += 2 : Continue While
                        Case "|"c : sb.Append("|"c) : i += 2 : Continue While
                    End Select
                End If
                sb.Append(s(i))
                i += 1
            End While
            Return sb.ToString()
        End Function

        Private Shared Function ParseScalar(type As String, s As String) As Object
            Select Case type
                Case "int" : Return Integer.Parse(s, Globalization.CultureInfo.InvariantCulture)
                Case "uint64" : Return ULong.Parse(s, Globalization.CultureInfo.InvariantCulture)
                Case "double" : Return Double.Parse(s, Globalization.CultureInfo.InvariantCulture)
                Case "bool" : Return Boolean.Parse(s)
                Case Else : Return s
            End Select
        End Function

        ''' <summary>Instances of a class in a namespace (names compared without regard to case).</summary>
        Public Function InstancesOf(ns As String, className As String, Optional anyClass As Boolean = False) As List(Of WmiInstance)
            Dim n = NormalizeNamespace(ns)
            Return _instances.Where(Function(x) String.Equals(NormalizeNamespace(x.Namespace), n, StringComparison.OrdinalIgnoreCase) AndAlso
                                                (anyClass OrElse String.Equals(x.ClassName, className, StringComparison.OrdinalIgnoreCase))).ToList()
        End Function

        ''' <summary>Runs a WQL SELECT against a namespace.</summary>
        Public Function Query(ns As String, wql As String) As List(Of WmiInstance)
            Dim q = WqlQuery.Parse(wql)
            Return InstancesOf(ns, q.ClassName).Where(Function(x) q.Matches(x)).ToList()
        End Function

        Friend Shared Function NormalizeNamespace(ns As String) As String
            If String.IsNullOrEmpty(ns) Then Return "root\cimv2"
            Dim n = ns.Replace("/"c, "\"c).Trim("\"c)
            ' A full path such as \\HOST\root\cimv2 keeps only the namespace.
            Dim idx = n.IndexOf("root", StringComparison.OrdinalIgnoreCase)
            If idx > 0 Then n = n.Substring(idx)
            Return n
        End Function

    End Class

    ''' <summary>One WMI instance: its namespace, class and properties.</summary>
    Public NotInheritable Class WmiInstance
        Public ReadOnly Property [Namespace] As String
        Public ReadOnly Property ClassName As String
        Public ReadOnly Property Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ns As String, cls As String)
            [Namespace] = ns
            ClassName = cls
        End Sub
    End Class

End Namespace
