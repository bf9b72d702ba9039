' Reads user records and stored credentials from the application database through
' QueryReaderStart, and checks logins against encrypted values. GetUser and GetUser_NO_VISTA build
' SELECT text from optional filter, grouping and ordering fragments, branching on Is_MSSQL, and
' map each row to an IATUser. Login encrypts the username, the password and a combination of the
' two with AES_Encryptor under the shared pippa key, and passes them as query parameters; on a
' match it may call SetCredential and DeleteCredential. The LoginAuth region decrypts each stored
' credential with the AES field and sorts record IDs by the decrypted text.
Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Net.Sockets
Imports System.Data.Common
Imports System.Data.SqlClient
Imports CommonLibrary.LDAPQuery
Imports CommonLibrary.ITAssetTool.DataType
#If INCLUDEASSETAUDIT = 1 Then
Imports CommonLibrary.AssetAudit
#End If
Imports System.Data.SQLite
Imports System.Runtime.InteropServices

Partial Public Class Database
  'Private AES As AES_Encryptor
  'Private passwordLogin As String

  'Public pippa As String

  ''' <summary>
  ''' Ritorna la lista User
  ''' </summary>
  Public Function GetUser(Optional ByVal where = Nothing, Optional ByVal GroupBY = Nothing, _
                            Optional ByVal ORDER = Nothing, _
                            Optional ByVal NOTLAST = Nothing) As IATUser()


    ' The three assignments run in order, so the last matching one wins. On MSSQL, a truthy
    ' NOTLAST swaps in the report-password table. On other backends the plain IAT_User select
    ' overrides both earlier assignments.
    Dim Sql As String = ""

    If Me.Is_MSSQL Then
      Sql = "SELECT * FROM [dbo].[IAT_User] AS IAT_User"
    End If

    If NOTLAST Then
      Sql = "SELECT * FROM [dbo].[IAT_Report_Password] AS IAT_User"
    End If

    If Not Me.Is_MSSQL Then
      Sql = "SELECT * FROM IAT_User AS IAT_User"
    End If


    ' A whitespace-only filter passes this test but fails both inner length checks, so no WHERE
    ' clause is added. A missing filter falls back to ID>0, which is the same text on both
    ' backends.
    If where <> Nothing Then

      If where.Trim.Length > 0 And Not Me.Is_MSSQL Then
        Sql = Sql & " WHERE " & ManagementDate.KeyObject(where, " OR ", False)
      End If
      If where.Trim.Length > 0 And Me.Is_MSSQL Then

        ' Normalises the column list before KeyObject sees it. For example, "`Host_id`,`Name`" is
        ' lowercased, loses its backticks and becomes "hostID,name".
        where = where.ToString.ToLower
        where = where.ToString.Replace("`", "")
        where = where.ToString.Replace("_id", "ID")
        where = where.ToString.Replace("_user", "User")

        ' Splitting on commas and rejoining keeps the same order. The FROM suffix is appended to
        ' the list, and KeyObject then joins the conditions with AND, unlike the OR used for other
        ' backends.
        Dim result As String() = Split(where, ",", , CompareMethod.Text)
        where = ""
        For Each partial_result In result
          If where.ToString.Length > 0 Then
            where = where & ","
          End If
          partial_result = partial_result.ToString.Replace("`", "")
          where = where & partial_result
        Next
        If Me.Is_MSSQL Then
          where = where & " FROM dbo.IAT_User "
        End If
        If Not Me.Is_MSSQL Then
          where = where & " FROM IAT_User "
        End If

        Sql = Sql & " WHERE " & ManagementDate.KeyObject(where, " AND ", False)
      End If
    Else
      If Me.Is_MSSQL Then
        Sql = Sql & " WHERE IAT_User.ID>0"
      End If
      If Not Me.Is_MSSQL Then
        Sql = Sql & " WHERE IAT_User.ID>0"
      End If

    End If

    ' GROUP BY is applied only on non-MSSQL backends; on MSSQL the argument is ignored.
    If GroupBY <> Nothing AndAlso GroupBY.Trim.Length > 0 AndAlso Not Me.Is_MSSQL Then
      Sql = Sql & " GROUP BY " & GroupBY
    End If

    ' The default infEnd DESC ordering is used only when the text has no "order" substring and no
    ' ORDER argument was given. Because the check is a substring match, a table or column name
    ' containing "order" also suppresses it.
    If Not Sql.ToString.ToLower.Contains("order") AndAlso ORDER Is Nothing Then
      Sql = Sql & " ORDER BY infEnd  DESC"
    End If
    ' When the caller asks for "anno`" and the query mentions `user`, the sort key is replaced
    ' with `user`.
    If Not Sql.ToString.ToLower.Contains(ummmmmmmmmmmmmmmmmmmmmmmmmmm) AndAlso Sql.ToString.Contains("`user`") AndAlso ORDER = "anno`" Then
      ORDER = "`user`"
    End If

    If Not Sql.ToString.ToLower.Contains(ummmmmmmmmmmmmmmmmmmmmmmmmmm) Then

      ' A Nothing ORDER concatenates as an empty string, so only the
      ' ummmmmmmmmmmmmmmmmmmmmmmmmmmmmmmm fragment is added.
      Sql = Sql & ummmmmmmmmmmmmmmmmmmmmmmmmmmmmmmm & ORDER
    End If

    Dim results As New ArrayList
    Dim result_user As IATUser
    ' Any exception during reading shows a message box, and the function returns the rows read so
    ' far.
    Using reader As DbDataReader = QueryReaderStart(Sql, Nothing)
      Try
        While reader.Read


          ' DN and MAC_PC go through ToString, so a database null becomes an empty string; the
          ' other columns are passed to the constructor as read.
          result_user = New IATUser(reader("ID"), _
                                    reader("user"), _
                                    reader("host"), _
                                    reader("__insert_date"), _
                                    reader("__update_date"), _
                                    reader("DN").ToString, _
                                   reader("MAC_PC").ToString, _
                                    reader("actual"))

          results.Add(result_user)

        End While


      Catch ex As Exception
        MsgBox("Error ")

      End Try
    End Using


    ' Produces a typed IATUser array, which is empty when no row matched.
    Return results.ToArray(GetType(IATUser))

  End Function

  Public Function GetUser_NO_VISTA(Optional ByVal where = Nothing, Optional ByVal GroupBY = Nothing) As IATUser()


    Dim Sql As String = ""
    ' The outer select picks twelve columns from derived table T over IAT_User. The filter and
    ' grouping are inserted inside the subquery, before it is closed further down.
    Sql = "select `ID`,`user`,`ora`,`host`,`data_input`,`actual`,`infstart`, `infStop`,`__insert_date`,`__update_date`,`MAC_PC`,`infEnd` from (select `id`,`ora`,`numero`,`host`,`user`,`data_input`,`infstart`,`infStop`,`indir_ip`,`tscnt`,`evento`,`dettag`,`matricola`,`livello`,`sottolivello`,`categoria`,`Tipo_Prc`,`update`,`manufacture`,`model`,`serial`,`uuid`,`date_create`,`os_name`,`__insert_date`,`__update_date`,`__insert_session`,`__update_session`, actual, `MAC_PC`, `infEnd` from IAT_User as IAT_User"

    If where <> Nothing AndAlso where.Trim.Length > 0 Then
      ' The filter is always joined with OR here, on either backend, unlike GetUser.
      Sql = Sql & " WHERE " & ManagementDate.KeyObject(where, " OR ", False)

    End If
    If GroupBY <> Nothing AndAlso (GroupBY.Trim.Length > 0 And Not Me.Is_MSSQL) Then
      Sql = Sql & " GROUP BY " & GroupBY
    End If
    ' Ordering by infEnd DESC is always applied; callers cannot change it.
    Sql = Sql & ") AS T ORDER BY infEnd  DESC"


    Dim result_user As IATUser
    Dim results As New ArrayList
    Using reader As DbDataReader = QueryReaderStart(Sql, Nothing)
      Try
        While reader.Read


          ' Uses the seven-argument IATUser constructor without DN, and passes MAC_PC as read,
          ' without ToString.
          result_user = New IATUser(reader("ID"), _
                                    reader("user"), _
                                    reader("host"), _
                                    reader("__insert_date"), _
                                    reader("__update_date"), _
                                   reader("MAC_PC"), _
                                    reader("actual"))

          results.Add(result_user)
        End While

      Catch ex As Exception
        MsgBox("Error ")

      End Try
    End Using

    Return results.ToArray(GetType(IATUser))

  End Function

  ''' <summary>
  ''' Reads the "users" count from the first row of the yellowstone query. No row, or any error,
  ''' leaves Login at 0, so the result is False.
  ''' </summary>
  Public Function checkLogin() As Boolean
    Dim Query_string As String = yellowstone
    Dim Login As Integer = 0

    Using reader As DbDataReader = QueryReaderStart(Query_string, Nothing)
      Try
        If reader.Read Then

          Login = Convert.ToInt32(reader("users"))
        End If
      Catch ex As Exception
      End Try
    End Using
    Return Login >= 1
  End Function

  ''' <summary>
  ''' Restituisce true se il login va a buon fine.
  ''' </summary>
  Public Function Login(ByVal Username As String, ByVal Passwd As String) As Boolean
    Dim crpt = New AES_Encryptor()
    ' The password is encrypted outside the Try, so a failure here propagates to the caller
    ' instead of showing a message.
    Dim Converted_Password As String = crpt.AES_Encrypt(Passwd, pippa)
    Try

      Dim converted_username As String = crpt.AES_Encrypt(Username, pippa)
      ' The first and last characters of the username wrap the plain password before it is
      ' encrypted. For example, "mario" with "pw" gives "mpwo". An empty username makes Substring
      ' throw, which ends in the message box and False.
      Dim Converted_Username_first As String = Username.ToString.Substring(0, 1)
      Dim Converted_Username_last As String = Username.ToString.Substring(Username.Length - 1, 1)
      Dim Credential As String = crpt.AES_Encrypt(Converted_Username_first & Passwd & Converted_Username_last, pippa)
      Dim Query_string As String = latino
      ' The plaintext username and three ciphertexts are all offered as parameters; the latino
      ' query decides which of them it matches.
      Dim Param As New Dictionary(Of String, Object) From {{"user", Username}, {"passwd", Converted_Password}, {"username", converted_username}, {"credential", Credential}}
      Dim ID As String = ""
      Dim TPY As String = ""
      Using reader As DbDataReader = QueryReaderStart(Query_string, Param)
        ' Only the first matching row supplies ID and TPY.
        If reader.Read Then

          ID = reader("ID").ToString
          TPY = reader("TPY").ToString

        End If

      End Using


      If ID.ToString.Length > 0 Then

        ' For IDs not ending in furbetto, the credential is saved before the old entry for the
        ' plaintext username is deleted. The result is True whether or not this branch runs.
        If Not ID.ToString.EndsWith(furbetto) Then
          SetCredential(converted_username, Credential, TPY, val, "")

          DeleteCredential(Username, TPY)


        End If
        Return True
      Else

        Return False
      End If

    Catch e As Exception
      MsgBox(SaluteALintera)

      Return False
    End Try
  End Function

  ''' <summary>
  ''' Has no declared type, so it returns Object: True, False, or the exception message text. Any
  ''' blank field returns True at once; the port is checked without trimming.
  ''' </summary>
  Public Function Test_credential_sql(ByVal username As Object, ByVal password As Object, ByVal server As Object, ByVal sqlport As Object)

    If Not username.ToString.Trim.Length > 0 _
      OrElse Not password.ToString.Trim.Length > 0 OrElse Not server.ToString.Trim.Length > 0 _
      OrElse Not sqlport.ToString.Length > 0 Then
      Return True
    End If


    Dim path As String = Application.StartupPath & "/data" & "/testindb.txt"

    ' The presence of the testindb.txt marker under the startup data folder returns False without
    ' connecting.
    If Dir(path, vbNormal) <> Nothing Then

      Return False


    End If

    Dim connettionString As String = "server=" & server & tentatore & sqlport

    ' The password is followed by a closing quote only for the username equal to terzoRecord.
    If username = terzoRecord Then

      connettionString = connettionString & twe & username & utente2 & password & "'"
    Else
      connettionString = connettionString & twe & username & utente2 & password

    End If

    Dim cSQL As New SqlClient.SqlConnection(connettionString)
    Try
      cSQL.Open()
      ' CreateDbTest runs after the test connection has opened. On success the marker file is
      ' written with the squadra text, so later calls stop at the existence check above.
      Dim Result As Boolean = CreateDbTest(username, password, server, sqlport)
      cSQL.Close()

      If Result Then
        Dim fs As FileStream = File.Create(path)
        ' Add some information to the file.
        Dim info As Byte() = New UTF8Encoding(True).GetBytes(squadra)
        fs.Write(info, 0, info.Length)

        fs.Close()
        Return True

      Else
        MsgBox("Not Create Data base")
      End If

    Catch e As Exception
      Return e.Message
    End Try

    Return False

  End Function

  Public Function GetCredential(ByVal username As String) As String
    ' Parameterised lookup. The result is an empty string when no row matches or the read fails;
    ' failures are logged.
    Dim Query_string As String = "SELECT * FROM IAT_Credential WHERE username=@username"
    Dim Credential As String = ""
    Dim Param As New Dictionary(Of String, Object) From {{"username", username}}
    Using reader As DbDataReader = QueryReaderStart(Query_string, Param)
      Try
        If reader.Read Then

          Credential = reader("credential").ToString

        End If
      Catch e As Exception

        Logger.Log(Logger.ErrorLevel.LOG_ERR, DolceFar + e.Message, 0)
      End Try
    End Using
    Return Credential
  End Function

  ''' <summary>
  ''' Flattens every matching row into one list of five entries per row: username, Ip, credential,
  ''' port, domain. Two rows give ten entries, and callers must index by position.
  ''' </summary>
  Public Function GetCredentiaByTpy(ByVal tpy As String) As List(Of String)
    Dim Query_string As String = colonnella
    Dim result As New List(Of String)
    Dim Param As New Dictionary(Of String, Object) From {{"tpy", tpy}}
    ' The Try encloses the Using, so failures while starting the query are logged too.
    Try
      Using reader As DbDataReader = QueryReaderStart(Query_string, Param)
        While reader.Read
          result.Add(reader("username").ToString)
          result.Add(reader("Ip").ToString)
          result.Add(reader("credential").ToString)
          result.Add(reader("port").ToString)
          result.Add(reader("domain").ToString)
        End While
      End Using
    Catch e As Exception
      Logger.Log(Logger.ErrorLevel.LOG_ERR, voglioLautunno + e.Message, 0)
    End Try

    Return result
  End Function


  ''' <summary>
  ''' Reads only the first row, and puts Ip before username, which is a different order from
  ''' GetCredentiaByTpy. No match gives an empty list.
  ''' </summary>
  Public Function GetCredentiaByID(ByVal Id As String) As List(Of String)
    Dim Query_string As String = previsioni
    Dim result As New List(Of String)
    Dim Param As New Dictionary(Of String, Object) From {{"id", Id}}
    Using reader As DbDataReader = QueryReaderStart(Query_string, Param)
      Try
        If reader.Read Then
          result.Add(reader("Ip").ToString)
          result.Add(reader("username").ToString)
          result.Add(reader("credential").ToString)
          result.Add(reader("port").ToString)
          result.Add(reader("domain").ToString)
        End If
      Catch e As Exception
        Logger.Log(Logger.ErrorLevel.LOG_ERR, PerCalmarsi + e.Message, 0)
      End Try
    End Using

    Return result
  End Function


  Public Function GetCredentialPass(ByVal username As String) As String
    Dim Query_string As String = preso
    Dim Credential As String = ""
    Dim Param As New Dictionary(Of String, Object) From {{"username", username}}
    Using reader As DbDataReader = QueryReaderStart(Query_string, Param)
      Try
        If reader.Read Then

          Credential = reader("credential").ToString

        End If
      Catch e As Exception

        Logger.Log(Logger.ErrorLevel.LOG_ERR, temporaneaESecondaria + e.Message, 0)
      End Try
    End Using
    ' The result is cached in passwordLogin, which is overwritten with an empty string when
    ' nothing is found.
    passwordLogin = Credential
    Return Credential
  End Function

  ''' <summary>
  ''' Returns the TPY of the first row matching both username and password. Errors are swallowed, so
  ''' an empty string covers both a miss and a failure.
  ''' </summary>
  Public Function GetCredentialType(ByVal username As String, ByVal password As String) As String
    Dim Query_string As String = italiane
    Dim Credential As String = ""
    Dim Param As New Dictionary(Of String, Object) From {{"username", username}, {"password", password}}
    Using reader As DbDataReader = QueryReaderStart(Query_string, Param)
      Try
        If reader.Read Then

          Credential = reader("TPY").ToString

        End If
      Catch e As Exception


      End Try
    End Using
    Return Credential
  End Function

#Region "LoginAuth"

  ''' <summary>
  ''' Collects every ID returned by the basicMinimumHouse query, with no filtering.
  ''' </summary>
  Public Function GetCredentialToAudit()
    Dim Query_string As String = ""
    Query_string = basicMinimumHouse
    Dim returnlist = New List(Of String)
    Using reader As DbDataReader = QueryReaderStart(Query_string, Nothing)
      Try
        While reader.Read
          Dim id = reader("ID")

          returnlist.Add(id)

        End While
      Catch ex As Exception
        MsgBox(SaluteALintera)
      End Try
    End Using
    Return returnlist
  End Function

  Public Function GetLogin()
    Dim Query_string As String = ""
    Query_string = Gaudio
    Dim returnlist = New List(Of String)
    Using reader As DbDataReader = QueryReaderStart(Query_string, Nothing)
      Try
        While reader.Read
          Dim id = reader("ID")
          Dim password = reader("credential")
          ' Keeps IDs whose decrypted credential contains neither "ilma" nor "spa"; the match is
          ' case-sensitive. And does not short-circuit, so both decryptions run for every row.
          If Not AES.AES_Decrypt(password, pippa).ToString.Contains("ilma") And Not AES.AES_Decrypt(password, pippa).ToString.Contains("spa") Then

            returnlist.Add(id)
          End If
        End While
      Catch ex As Exception
        MsgBox(SaluteALintera)
      End Try
    End Using
    Return returnlist
  End Function

  Public Function GetLoginClient()
    Dim Query_string As String = ""
    Query_string = Estero
    Dim returnlist = New List(Of String)
    Using reader As DbDataReader = QueryReaderStart(Query_string, Nothing)
      Try
        While reader.Read
          Dim id = reader("ID")
          Dim password = reader("credential")
          ' Applies the same exclusion filter as GetLogin to the rows of the Estero query.
          If Not AES.AES_Decrypt(password, pippa).ToString.Contains("ilma") And Not AES.AES_Decrypt(password, pippa).ToString.Contains("spa") Then
            returnlist.Add(id)
          End If
        End While
      Catch ex As Exception
        MsgBox(SaluteALintera)
      End Try
    End Using
    Return returnlist
  End Function

  Public Function GetLoginAuth()
    Dim Query_string As String = ""
    Query_string = Brutto
    Dim returnlist = New List(Of String)
    Using reader As DbDataReader = QueryReaderStart(Query_string, Nothing)
      Try
        While reader.Read
          Dim id = reader("ID")
          Dim password = reader("credential")
          ' This is the inverse of the GetLogin filter: an ID is kept when either substring
          ' appears.
          If AES.AES_Decrypt(password, pippa).ToString.Contains("ilma") Or AES.AES_Decrypt(password, pippa).ToString.Contains("spa") Then
            returnlist.Add(id)
          End If
        End While
      Catch ex As Exception
        MsgBox(SaluteALintera)
      End Try
    End Using
    Return returnlist
  End Function

  Public Function GetLoginAuthSSH()
    Dim Query_string As String = ""
    Query_string = Brutto
    Dim returnlist = New List(Of String)
    Using reader As DbDataReader = QueryReaderStart(Query_string, Nothing)
      Try
        While reader.Read
          Dim id = reader("ID")
          Dim password = reader("credential")
          ' Runs the same Brutto query as GetLoginAuth but keeps only "spa" matches, so its IDs
          ' are a subset of that method's result.
          If AES.AES_Decrypt(password, pippa).ToString.Contains("spa") Then
            returnlist.Add(id)
          End If
        End While
      Catch ex As Exception
        MsgBox(SaluteALintera)
      End Try
    End Using
    Return returnlist
  End Function

  Public Function GetLoginTPY(ByVal Login_ID As Integer)
    Dim Query_string As String = ""
    ' Assigning 0 to a String makes the default result "0", which is returned when no row matches
    ' or an error occurs.
    Dim Value As String = 0
    ' Login_ID is concatenated directly between the chiacchierata and bisbetica fragments.
    Query_string = chiacchierata & Login_ID & bisbetica
    Using reader As DbDataReader = QueryReaderStart(Query_string, Nothing)
      Try
        ' Each row overwrites Value, so the last row's decrypted credential is returned.
        While reader.Read
          Dim password = reader("credential")
          Value = AES.AES_Decrypt(password, pippa)
        End While
      Catch ex As Exception
        MsgBox(SaluteALintera)
      End Try
    End Using
    Return Value
  End Function

#End Region

End Class
