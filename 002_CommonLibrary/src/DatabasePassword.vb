''' <summary>
''' The SQLite store opened before the config is known (SMNP start, Report): same store, same
''' members as Database (GetConfig, GetDbVersion, UpdateDB).
''' </summary>
Public Class DatabasePassword
    Inherits Database

    Private Shared instance_ As DatabasePassword = Nothing

    Private Sub New()
        MyBase.New(False, Nothing)
    End Sub

    Public Shared Shadows Function GetInstance() As DatabasePassword
        If TypeOf instanceSqlite_ Is DatabasePassword Then Return CType(instanceSqlite_, DatabasePassword)
        If instance_ Is Nothing Then
            instance_ = New DatabasePassword()
            If instanceSqlite_ Is Nothing Then instanceSqlite_ = instance_
        End If
        Return instance_
    End Function

End Class
