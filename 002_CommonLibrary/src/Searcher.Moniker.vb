' The WMI moniker binding that Windows' COM does for GetObject("winmgmts:..."): Searcher's
' unqualified GetObject calls reach this member before Microsoft.VisualBasic.Interaction.GetObject, whose
' moniker binding Mono lacks. A "winmgmts:" moniker - [{security settings}!][\\host][\namespace][:object path] -
' is handed to the WMI library's locator (CreateObject("WbemScripting.SWbemLocator").ConnectServer) and gives its
' services object, or with an object path what Get(path) gives on it; other monikers go on to Interaction.GetObject.
Partial Public Class Searcher

    Private Shared Function GetObject(PathName As String, Optional [Class] As String = Nothing) As Object
        Const Scheme = "winmgmts:"
        If Not PathName.StartsWith(Scheme, StringComparison.OrdinalIgnoreCase) Then Return Interaction.GetObject(PathName, [Class])
        Dim rest = PathName.Substring(Scheme.Length)
        If rest.StartsWith("{") Then rest = rest.Substring(rest.IndexOf("}"c) + 1).TrimStart("!"c)
        Dim host = "."
        If rest.StartsWith("\\") Then
            Dim cut = (rest & "\").IndexOf("\"c, 2)
            host = rest.Substring(2, cut - 2)
            rest = rest.Substring(Math.Min(cut + 1, rest.Length))
        End If
        Dim parts = rest.Split({":"c}, 2)
        Dim services = CreateObject("WbemScripting.SWbemLocator").ConnectServer(host, parts(0))
        Return If(parts.Length > 1, services.Get(parts(1)), services)
    End Function

End Class
