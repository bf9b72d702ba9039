' Keeps SNMP device records in Smnp_Oid, appends timestamped OID readings to Smnp_OidValue and
' looks up user alert definitions. AddSMNP updates the existing row for an IP or inserts a new
' one. AddOID always appends a reading with an epoch date. QueryAlertNew cleans a caller-supplied
' WHERE clause and hands a SELECT on alert_user to CheckAlert, which returns one
' "NameAlert@TypeAlert" string per row.
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.Deployment.Internal

Partial Public Class Database

    ''' <summary>
    ''' Only runs a SELECT through Query and returns whether Query gave back something other than
    ''' Nothing. No rows are changed.
    ''' </summary>
    Public Function UpdateSMNPType(ByVal Type As String, ByVal Ico As String, ByVal IP As String) As Boolean
        Dim affectedRows = Query("SELECT * FROM Smnp_Oid WHERE Type  = " & Escape(Type) & " AND Ico  = " & Escape(Ico) & " AND IP  = " & Escape(IP))
        ' Logga il risultato del controllo
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, String.Format("{0} - {1}", DateTime.Now, "[UpdateSMNPType] - Controllo IP: " & IP & " - " & Type), 0)

        Return affectedRows IsNot Nothing
    End Function

    Public Function AddSMNP(ByVal Id_device As String, ByVal Name As String, ByVal OID As String, ByVal OIDDescription As String, ByVal Description As String, ByVal UpTime As String, ByVal Contact As String, ByVal Location As String, ByVal Type As String, ByVal Ico As String, ByVal IP As String) As Boolean
        Dim result As Object
        Dim parameters As New List(Of DbParameter)

        AddParameters(parameters, New Dictionary(Of String, Object) From {
           {"Id_device", Id_device},
           {"Name", Name},
           {"OID", OID},
           {"OIDDescription", OIDDescription},
           {"Description", Description},
            {"UpTime", UpTime},
            {"Contact", Contact},
            {"Location", Location},
            {"Type", Type},
            {"Ico", Ico},
            {"IP", IP},
            {"Date", ManagementDate.DateTimeToEpoch(Now)}
        })
        ' AlreadyExist looks up the row for this IP. A result of 0 or below, or exactly 999999,
        ' takes the insert path. Any other value is used as the Id of the row to update.
        Dim alreadyinsert = AlreadyExist(TableList.Smnp, "IP = '" & Escape(IP) & "'", Nothing, Nothing)
        If alreadyinsert <= 0 Or alreadyinsert = 999999 Then
            result = Query("INSERT INTO Smnp_Oid (Id_device,Name, OID,OIDDescription, Description, UpTime, Contact, Location, Type, Ico, IP, Date) VALUES (@Id_device,@Name,@OID,@OIDDescription,@Description, @UpTime, @Contact, @Location,@Type,@Ico,@IP,@Date)", parameters.ToArray)
        Else
            ' The update rewrites every column except IP and stamps the current epoch Date. It
            ' builds its SQL from Escape'd literals, so the parameter list is used only by the
            ' insert.
            result = Query("UPDATE Smnp_Oid SET Id_device = '" & Escape(Id_device) & "', Name = '" & Escape(Name) & "',OID = '" & Escape(OID) & "',OIDDescription = '" & Escape(OIDDescription) & "', Description = '" & Escape(Description) & "', UpTime = '" & Escape(UpTime) & "', Contact = '" & Escape(Contact) & "', Location = '" & Escape(Location) & "',Type = '" & Escape(Type) & "',Ico = '" & Escape(Ico) & "',Date = " & ManagementDate.DateTimeToEpoch(Now) & " WHERE Id = " & alreadyinsert & "")
        End If

        ' Logga il risultato del controllo
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, String.Format("{0} - {1}", DateTime.Now, "[AddSMNP] - Inserimento : " & Name & " - " & OID & " - " & Description), 0)

        Return result IsNot Nothing
    End Function

    ''' <summary>
    ''' Asks for confirmation in a Yes/No box and deletes by name only on Yes. True is returned
    ''' either way, so the result does not show whether a row was removed.
    ''' </summary>
    Public Function DeleteSMNP(ByVal Name As String) As Boolean

        Dim eliminare = MsgBox("Vuoi eliminare il SMNP Oid: " & Name & "?", vbYesNo, "Elimina SMNP Oid")
        If eliminare = vbYes Then
            Query("DELETE FROM Smnp_Oid WHERE name = " & Escape(Name))
        End If

        Return True
    End Function

    ''' <summary>
    ''' Each call inserts a new reading; nothing is looked up or replaced. The date comes from the
    ''' caller, not the current clock.
    ''' </summary>
    Public Function AddOID(ByVal IP As String, ByVal OID As String, ByVal Value As String, ByVal data As Date) As Boolean
        Dim parameters As New List(Of DbParameter)

        AddParameters(parameters, New Dictionary(Of String, Object) From {
           {"IP", IP},
           {"OID", OID},
           {"Value", Value},
            {"Date", ManagementDate.DateTimeToEpoch(data)}
        })
        Dim result As Object = Query("INSERT INTO Smnp_OidValue (IP, OID, Value, Date) VALUES (@IP,@OID,@Value,@Date)", parameters.ToArray)


        ' Logga il risultato del controllo
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, String.Format("{0} - {1}", DateTime.Now, "[AddOID] - Inserimento : " & IP & " - " & OID & " - " & Value), 0)

        Return result IsNot Nothing
    End Function

    ''' <summary>
    ''' There is no declared return type, so the result is Object. The double quotes around
    ''' CodeName, IP, NameAlert and TypeAlert are removed, and around Path only for DIRECTORY. For
    ''' example, "CodeName" = 'X' in quotes becomes CodeName = 'X'. The six recognised tables all
    ''' run the same SELECT, and any other table returns Nothing. Exceptions, such as a Nothing
    ''' where, are swallowed and return listaAlert as it stands.
    ''' </summary>
    Public Function QueryAlertNew(ByVal table As String, ByVal where As String, ByVal lista_nomi_alert As List(Of String), ByVal AuditUndecrypted As Boolean)
        Dim listaAlert As List(Of String) = Nothing ' Questa sarà la lista restituita
        Try
            where = where.Replace("""CodeName""", "CodeName")
            where = where.Replace("""IP""", "IP")
            where = where.Replace("""NameAlert""", "NameAlert")
            where = where.Replace("""TypeAlert""", "TypeAlert")
            If table.ToUpper = "SMNP" Then
                listaAlert = CheckAlert("SELECT NameAlert, TypeAlert  FROM alert_user WHERE " & where)
            End If

            If table.ToUpper = "DIRECTORY" Then
                where = where.Replace("""Path""", "Path")
                listaAlert = CheckAlert("SELECT NameAlert, TypeAlert  FROM alert_user WHERE " & where)
            End If

            If table.ToUpper = "PACKAGELIST" Then
                listaAlert = CheckAlert("SELECT NameAlert, TypeAlert  FROM alert_user WHERE " & where)
            End If

            If table.ToUpper = "PORT" Then
                listaAlert = CheckAlert("SELECT NameAlert, TypeAlert  FROM alert_user WHERE " & where)
            End If

            If table.ToUpper = "RULES" Then
                listaAlert = CheckAlert("SELECT NameAlert, TypeAlert  FROM alert_user WHERE " & where)
            End If

            If table.ToUpper = "AUDIT" Then
                listaAlert = CheckAlert("SELECT NameAlert, TypeAlert  FROM alert_user WHERE " & where)
            End If

            Return listaAlert
        Catch ex As Exception
            Return listaAlert
        End Try

    End Function

    ''' <summary>
    ''' Each row becomes "NameAlert@TypeAlert", for example A and B give "A@B". nome and typeAlert
    ''' are inferred as String, so a NULL column throws, and the catch returns the entries collected
    ''' so far after a message box.
    ''' </summary>
    Public Function CheckAlert(ByVal query As String) As List(Of String)
        Dim list As New List(Of String)
        Dim nome = ""
        Dim typeAlert = ""

        Using reader As DbDataReader = QueryReaderStart(query, Nothing)
            Try
                Do While reader.Read
                    nome = reader("NameAlert")
                    typeAlert = reader("TypeAlert")
                    list.Add(nome & "@" & typeAlert)
                Loop
            Catch ex As Exception
                MsgBox("Errore durante la lettura degli alert")
            End Try
        End Using

        Return list
    End Function

    Public Class GetNewProcessOptions
        ''' <summary>
        ''' Approved is nullable, so besides True and False it can be left as Nothing.
        ''' </summary>
        Public Approved As Boolean?
        Public ProcessDate As DateTime
    End Class

    ''' <summary>
    ''' Private to Database, with SQLite as 0 and MSSQL as 1.
    ''' </summary>
    Private Enum DBTypes As Integer
        SQLite = 0
        MSSQL = 1
    End Enum
End Class
