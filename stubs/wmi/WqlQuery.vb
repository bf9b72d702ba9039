' Turns WQL text into a class name and a compiled predicate: Parse tokenizes, reads the SELECT
' list and FROM class, and builds WHERE by recursive descent into nested lambdas that Matches
' applies to each instance; FromPath rewrites an object path as such a query.
Imports System.Management
Imports System.Text.RegularExpressions

Namespace WmiStub

    ''' <summary>
    ''' A WQL data query: <c>SELECT props FROM Class [WHERE condition]</c>. The condition may use AND, OR, NOT,
    ''' parentheses, = &lt;&gt; != &lt; &gt; &lt;= &gt;= LIKE (with % and _), IS [NOT] NULL; values are quoted
    ''' strings, numbers, TRUE/FALSE or NULL. Names and text compare without regard to case, as in WMI.
    ''' </summary>
    Public NotInheritable Class WqlQuery

        Public Property ClassName As String
        ''' <summary>
        ''' The SELECT list is recorded but not applied, so every property stays readable, whereas
        ''' real WMI returns only the selected properties and the keys.
        ''' </summary>
        Public Property Selected As New List(Of String)
        Private _where As Func(Of WmiInstance, Boolean) = Function(x) True

        Private ReadOnly _tokens As New List(Of String)
        Private _pos As Integer

        Public Shared Function Parse(wql As String) As WqlQuery
            Dim q As New WqlQuery()
            q.Tokenize(wql)
            q.Expect("SELECT")
            Do
                Dim t = q.NextToken()
                If t <> "," Then q.Selected.Add(t)
            Loop While q.Peek() IsNot Nothing AndAlso Not q.PeekIs("FROM")
            q.Expect("FROM")
            q.ClassName = q.NextToken()
            If q.PeekIs("WHERE") Then
                q.NextToken()
                q._where = q.ParseOr()
            End If
            Return q
        End Function

        ''' <summary>Parses a class name or an object path (<c>Class.Key='v',Key2='w'</c>) as a query.</summary>
        Public Shared Function FromPath(path As String) As WqlQuery
            Dim p = path
            Dim colon = p.LastIndexOf(":"c, If(p.IndexOf("."c) > 0, p.IndexOf("."c), p.Length - 1))
            If colon >= 0 AndAlso p.IndexOf("root", StringComparison.OrdinalIgnoreCase) >= 0 Then p = p.Substring(colon + 1)
            Dim dot = p.IndexOf("."c)
            If dot < 0 Then Return Parse("SELECT * FROM " & p)
            Dim keys = p.Substring(dot + 1)
            Dim cond = String.Join(" AND ", Regex.Matches(keys, "(\w+)\s*=\s*(""[^""]*""|'[^']*'|[^,]+)").Cast(Of Match)().
                                   Select(Function(m) m.Groups(1).Value & " = '" & m.Groups(2).Value.Trim(""""c, "'"c) & "'"))
            Return Parse("SELECT * FROM " & p.Substring(0, dot) & If(cond.Length > 0, " WHERE " & cond, ""))
        End Function

        Public Function Matches(x As WmiInstance) As Boolean
            Return _where(x)
        End Function

        ' ---- tokens ----
        Private Sub Tokenize(s As String)
            Dim i = 0
            While i < s.Length
                Dim c = s(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "'"c OrElse c = """"c Then
                    Dim j = i + 1
                    Dim sb As New Text.StringBuilder()
                    While j < s.Length
                        If s(j) = c Then
                            If j + 1 < s.Length AndAlso s(j + 1) = c Then
                                sb.Append(c) : j += 2 : Continue While
                            End If
                            Exit While
                        End If
                        If s(j) = "\"c AndAlso j + 1 < s.Length AndAlso (s(j + 1) = c OrElse s(j + 1) = "\"c) Then
                            sb.Append(s(j + 1)) : j += 2 : Continue While
                        End If
                        sb.Append(s(j))
                        j += 1
                    End While
                    _tokens.Add(ChrW(1) & sb.ToString())   ' marks a string literal
                    i = j + 1
                ElseIf "(),=".IndexOf(c) >= 0 Then
                    _tokens.Add(c.ToString()) : i += 1
                ElseIf c = "<"c OrElse c = ">"c OrElse c = "!"c Then
                    If i + 1 < s.Length AndAlso (s(i + 1) = "="c OrElse (c = "<"c AndAlso s(i + 1) = ">"c)) Then
                        _tokens.Add(s.Substring(i, 2)) : i += 2
                    Else
                        _tokens.Add(c.ToString()) : i += 1
                    End If
                Else
                    Dim j = i
                    While j < s.Length AndAlso Not Char.IsWhiteSpace(s(j)) AndAlso "(),=<>!'""".IndexOf(s(j)) < 0
                        j += 1
                    End While
                    _tokens.Add(s.Substring(i, j - i))
                    i = j
                End If
            End While
        End Sub

        Private Function Peek() As String
            Return If(_pos < _tokens.Count, _tokens(_pos), Nothing)
        End Function

        Private Function PeekIs(word As String) As Boolean
            Dim t = Peek()
            Return t IsNot Nothing AndAlso String.Equals(t, word, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function NextToken() As String
            ' A malformed query throws ManagementException here; through the scripting objects
            ' real WMI reports a COMException instead.
            If _pos >= _tokens.Count Then Throw New ManagementException("Invalid query")
            _pos += 1
            Return _tokens(_pos - 1)
        End Function

        Private Sub Expect(word As String)
            If Not String.Equals(NextToken(), word, StringComparison.OrdinalIgnoreCase) Then Throw New ManagementException("Invalid query")
        End Sub

        ' ---- conditions ----
        Private Function ParseOr() As Func(Of WmiInstance, Boolean)
            Dim left = ParseAnd()
            While PeekIs("OR")
                NextToken()
                Dim l = left, r = ParseAnd()
                left = Function(x) l(x) OrElse r(x)
            End While
            Return left
        End Function

        Private Function ParseAnd() As Func(Of WmiInstance, Boolean)
            Dim left = ParseNot()
            While PeekIs("AND")
                NextToken()
                Dim l = left, r = ParseNot()
                left = Function(x) l(x) AndAlso r(x)
            End While
            Return left
        End Function

        Private Function ParseNot() As Func(Of WmiInstance, Boolean)
            If PeekIs("NOT") Then
                NextToken()
                Dim inner = ParseNot()
                Return Function(x) Not inner(x)
            End If
            If Peek() = "(" Then
                NextToken()
                Dim inner = ParseOr()
                If NextToken() <> ")" Then Throw New ManagementException("Invalid query")
                Return inner
            End If
            Dim prop = NextToken()
            If PeekIs("IS") Then
                NextToken()
                Dim negate = PeekIs("NOT")
                If negate Then NextToken()
                NextToken() ' NULL
                Return Function(x) (GetValue(x, prop) Is Nothing) Xor negate
            End If
            Dim op = NextToken().ToUpperInvariant()
            Dim literal = ParseLiteral(NextToken())
            Return Function(x) Compare(GetValue(x, prop), op, literal)
        End Function

        Private Shared Function ParseLiteral(t As String) As Object
            If t.Length > 0 AndAlso t(0) = ChrW(1) Then Return t.Substring(1)
            If String.Equals(t, "TRUE", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(t, "FALSE", StringComparison.OrdinalIgnoreCase) Then Return False
            If String.Equals(t, "NULL", StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Dim d As Double
            If Double.TryParse(t, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return d
            Return t
        End Function

        Private Shared Function GetValue(x As WmiInstance, prop As String) As Object
            Dim v As Object = Nothing
            x.Properties.TryGetValue(prop, v)
            Return v
        End Function

        Private Shared Function Compare(value As Object, op As String, literal As Object) As Boolean
            If value Is Nothing OrElse literal Is Nothing Then
                Return If(op = "=", value Is literal, If(op = "<>" OrElse op = "!=", value IsNot literal, False))
            End If
            If TypeOf value Is Array AndAlso Not TypeOf value Is String Then
                For Each item In CType(value, Array)
                    If Compare(item, op, literal) Then Return True
                Next
                Return False
            End If
            If op = "LIKE" Then
                ' Only % and _ are wildcards here; the real WQL LIKE also takes [ ] character
                ' sets, which this pattern treats as literal text.
                Dim pattern = "^" & Regex.Escape(CStr(literal)).Replace("%", ".*").Replace("_", ".") & "$"
                Return Regex.IsMatch(CStr(value), pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            End If
            Dim c As Integer
            If TypeOf literal Is Boolean Then
                Dim b As Boolean
                If Not Boolean.TryParse(CStr(value), b) Then Return op = "<>" OrElse op = "!="
                c = b.CompareTo(CBool(literal))
            Else
                Dim dv, dl As Double
                ' Any two values that both parse as numbers compare numerically, even a string
                ' property against a quoted literal, where WMI compares string properties as text.
                If Double.TryParse(CStr(value), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dv) AndAlso
                   Double.TryParse(CStr(literal), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dl) Then
                    c = dv.CompareTo(dl)
                Else
                    c = String.Compare(NormalizePath(CStr(value)), NormalizePath(CStr(literal)), StringComparison.OrdinalIgnoreCase)
                End If
            End If
            Select Case op
                Case "=" : Return c = 0
                Case "<>", "!=" : Return c <> 0
                Case "<" : Return c < 0
                Case ">" : Return c > 0
                Case "<=" : Return c <= 0
                Case ">=" : Return c >= 0
            End Select
            Return False
        End Function

        ''' <summary>Object paths compare without server/namespace prefix and with either kind of quote.</summary>
        Private Shared Function NormalizePath(s As String) As String
            If s.IndexOf("="c) < 0 OrElse s.IndexOf("."c) < 0 Then Return s
            Dim p = s
            Dim colon = p.IndexOf(":"c)
            If p.StartsWith("\\") AndAlso colon > 0 Then p = p.Substring(colon + 1)
            Return p.Replace(""""c, "'"c)
        End Function

    End Class

End Namespace
