''' <summary>
''' Strings of Database.UsersAndLogins (logins and credentials), which reaches them as bare names through
''' its `Imports CommonLibrary.LDAPQuery`. Table and column names follow the store's schema
''' (IAT_Credential). A file-level import outranks the project-level Microsoft.VisualBasic import,
''' so `val` here wins over Conversion.Val inside Database.UsersAndLogins only.
''' </summary>
Public Class LDAPQuery

    ' checkLogin: number of stored logins, read as reader("users").
    Public Shared ReadOnly Property yellowstone As String = "SELECT COUNT(*) AS users FROM IAT_Credential"

    ' Login: matches a stored login either in the old form (plain user, encrypted password) or in
    ' the current form (encrypted user, encrypted first letter + password + last letter). A row in
    ' the current form returns an ID ending with furbetto, so it is not converted again; a row in the
    ' old form returns its numeric ID and is rewritten through SetCredential.
    Public Shared ReadOnly Property latino As String = "SELECT CASE WHEN username = @username THEN 'current' ELSE CAST(ID AS VARCHAR(20)) END AS ID, tpy AS TPY FROM IAT_Credential WHERE (username = @user AND credential = @passwd) OR (username = @username AND credential = @credential) ORDER BY CASE WHEN username = @username THEN 0 ELSE 1 END"
    Public Shared ReadOnly Property furbetto As String = "current"
    ' Enable value of a login rewritten by Login (IAT_Credential.Enable, default '1').
    Public Shared ReadOnly Property val As String = "1"
    Public Shared ReadOnly Property SaluteALintera As String = "Error while reading the logins."

    ' GetUser: Sql.ToLower is searched for the first; the second is put before the ORDER argument.
    Public Shared ReadOnly Property ummmmmmmmmmmmmmmmmmmmmmmmmmm As String = "order by"
    Public Shared ReadOnly Property ummmmmmmmmmmmmmmmmmmmmmmmmmmmmmmm As String = " ORDER BY "

    ' Test_credential_sql: "server=" & server & tentatore & port & twe & user & utente2 & password.
    Public Shared ReadOnly Property tentatore As String = ","
    Public Shared ReadOnly Property twe As String = ";user id="
    Public Shared ReadOnly Property utente2 As String = ";password="
    ' The quote branch is never reached: a blank user name already returned before it.
    Public Shared ReadOnly Property terzoRecord As String = ""
    ' Text written to data/testindb.txt once the SQL Server test database was created.
    Public Shared ReadOnly Property squadra As String = "SQL Server database test passed."

    ' GetCredential / GetCredentialPass / GetCredentialType.
    Public Shared ReadOnly Property DolceFar As String = "Error reading the credential: "
    Public Shared ReadOnly Property preso As String = "SELECT credential FROM IAT_Credential WHERE username = @username"
    Public Shared ReadOnly Property temporaneaESecondaria As String = "Error reading the credential password: "
    Public Shared ReadOnly Property italiane As String = "SELECT tpy AS TPY FROM IAT_Credential WHERE username = @username AND credential = @password"

    ' GetCredentiaByTpy: five values per row. The scanner (SMNP Module1) reads them as
    ' (key of the credential, encrypted user name, credential, port, domain), and passes the key to
    ' GetCredentiaByID, whose second value it decrypts as the password.
    Public Shared ReadOnly Property colonnella As String = "SELECT ID AS username, username AS Ip, credential, port, domain FROM IAT_Credential WHERE tpy = @tpy ORDER BY ID"
    Public Shared ReadOnly Property voglioLautunno As String = "Error reading the credentials by type: "
    ' GetCredentiaByID: (Ip, password, credential, port, domain).
    Public Shared ReadOnly Property previsioni As String = "SELECT Ip, credential AS username, credential, port, domain FROM IAT_Credential WHERE ID = @id"
    Public Shared ReadOnly Property PerCalmarsi As String = "Error reading the credential by ID: "

    ' LoginAuth region: rows (ID[, credential]) that the methods filter after decrypting.
    Public Shared ReadOnly Property basicMinimumHouse As String = "SELECT ID FROM IAT_Credential WHERE Enable = '1' ORDER BY ID"
    Public Shared ReadOnly Property Gaudio As String = "SELECT ID, credential FROM IAT_Credential ORDER BY ID"
    Public Shared ReadOnly Property Estero As String = "SELECT ID, credential FROM IAT_Credential WHERE Enable = '1' ORDER BY ID"
    Public Shared ReadOnly Property Brutto As String = "SELECT ID, credential FROM IAT_Credential ORDER BY ID"
    ' GetLoginTPY(Login_ID): chiacchierata & Login_ID & bisbetica.
    Public Shared ReadOnly Property chiacchierata As String = "SELECT credential FROM IAT_Credential WHERE ID = '"
    Public Shared ReadOnly Property bisbetica As String = "'"

End Class
