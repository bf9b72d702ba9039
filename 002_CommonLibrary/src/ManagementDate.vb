''' <summary>
''' Dates are stored as epoch seconds: whole seconds from 1970-01-01 00:00 to the wall-clock date
''' given (no time-zone shift), so EpochToDateTime(DateTimeToEpoch(d)) gives d back to the second.
''' The WHERE helpers take the condition text a caller built, an optional fragment that goes in
''' front of it, and the Is_MSSQL flag; they return the text to append after WHERE/AND.
''' </summary>
Public Class ManagementDate

    Private Shared ReadOnly Origin As New DateTime(1970, 1, 1, 0, 0, 0)

    Public Shared Function DateTimeToEpoch(value As Date) As Integer
        Return CInt(Math.Floor((value - Origin).TotalSeconds))
    End Function

    Public Shared Function EpochToDateTime(epoch) As Date
        Return Origin.AddSeconds(CDbl(epoch))
    End Function

    ''' <summary>Condition text without a leading WHERE, with SQL Server's '=' for SQLite's '=='.</summary>
    Public Shared Function CleanDate(where As Object, Optional Is_MSSQL As Boolean = True) As String
        Dim text As String = CStr(where).Trim()
        If text.StartsWith("WHERE ", StringComparison.OrdinalIgnoreCase) Then text = text.Substring(6).Trim()
        If Is_MSSQL Then text = text.Replace("==", "=")
        Return text
    End Function

    Public Shared Function vk(where As Object, prefix As Object, Is_MSSQL As Boolean) As String
        Return CStr(prefix) & CleanDate(where, Is_MSSQL)
    End Function

    Public Shared Function esp(where As Object, prefix As Object, Is_MSSQL As Boolean) As String
        Return vk(where, prefix, Is_MSSQL)
    End Function

    Public Shared Function GetWhere(where As Object, prefix As Object, Is_MSSQL As Boolean) As String
        Return vk(where, prefix, Is_MSSQL)
    End Function

    Public Shared Function where_get(where As Object, prefix As Object, Is_MSSQL As Boolean) As String
        Return vk(where, prefix, Is_MSSQL)
    End Function

    Public Shared Function ParseSQLString(where As Object, prefix As Object, Is_MSSQL As Boolean) As String
        Return vk(where, prefix, Is_MSSQL)
    End Function

    ''' <summary>Conditions separated by ';' joined with the given operator (" OR ", " AND ").</summary>
    Public Shared Function KeyObject(where As Object, joiner As String, Is_MSSQL As Boolean) As String
        Dim parts As New List(Of String)
        For Each part As String In CleanDate(where, Is_MSSQL).Split(";"c)
            If part.Trim().Length > 0 Then parts.Add(part.Trim())
        Next
        Return String.Join(joiner, parts)
    End Function

End Class
