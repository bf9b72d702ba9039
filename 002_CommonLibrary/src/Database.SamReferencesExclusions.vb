' Stores and removes TabVar variable rows, software asset (SAM) records, their purchase
' references, local users, notes, exclusions and display rows. Most write methods put named values
' in a dictionary, turn them into DbParameter objects with AddParameters, and run the SQL through
' Query. They report success as whether Query returned something other than Nothing. GetSAM,
' GetReference and GetExclusion build a SELECT string, walk a DbDataReader from QueryReaderStart
' and map each row to an ITAssetTool.DataType object. If a read fails they show a message box and
' return the rows collected so far. Dates are written as epoch values via
' ManagementDate.DateTimeToEpoch.
Imports System.Data.Common

Partial Public Class Database
#Region "Variable"


#End Region

#Region "INSERT"
    ''' <summary>
    ''' RemoveTabVar : remove a variable stored inside the database.
    ''' </summary>
    ''' <param name="Code">code of the group of variables</param>
    Public Function RemoveTabVar(Optional ByVal Code As String = "", Optional ByVal Field As String = "", Optional ByVal Value As String = "") As Boolean
        ' Holds the optional value filter. It is appended to the TabVar deletes only when Value is
        ' non-empty, for example Value "x" gives " AND value=@Value".
        Dim String_Query As String = ""
        Dim OBJ As Object
        ' Nothing arguments become "" so every parameter has a value. All three names go into each
        ' parameter list, whichever statement runs.
        Dim Valeurs_Parametre As New Dictionary(Of String, Object) From {
            {"Code", If(Code, "")},
            {"Field", If(Field, "")},
            {"Value", If(Value, "")}
        }
        If Not IsNothing(Value) AndAlso Value.Length > 0 Then
            String_Query = " AND value=@Value"
        End If

        ' An empty Field only writes a console line. No Return is reached on this path, so the
        ' function returns the Boolean default, False.
        If Field = "" Then
            Console.WriteLine(Now() & " EMPTY Field")
        Else
            ' With no Code, the TabVar delete matches Field in every group. Matching Preference
            ' rows are removed as well. The Preference delete always compares Value, so an empty
            ' Value removes only Preference rows whose Value is "".
            If Code = "" Then
                Dim Liste_Parametre As New List(Of DbParameter)
                AddParameters(Liste_Parametre, Valeurs_Parametre)
                OBJ = Query("DELETE FROM TabVar WHERE Field=@Field" & String_Query, Liste_Parametre.ToArray())

                ' A new parameter list is built for the second statement instead of passing
                ' Liste_Parametre again.
                Dim Liste_Preference As New List(Of DbParameter)
                AddParameters(Liste_Preference, Valeurs_Parametre)
                OBJ = Query("DELETE FROM Preference WHERE Field=@Field AND Value=@Value", Liste_Preference.ToArray())
            Else
                ' With a Code, the delete is limited to that Code_regroupment group. A non-empty
                ' Value narrows it further to that value.
                Dim Liste_Parametre As New List(Of DbParameter)
                AddParameters(Liste_Parametre, Valeurs_Parametre)

                If Not IsNothing(Value) AndAlso Value.Length > 0 Then
                    OBJ = Query("DELETE FROM TabVar WHERE Code_regroupment=@Code AND Field=@Field" & String_Query, Liste_Parametre.ToArray())
                Else
                    OBJ = Query("DELETE FROM TabVar WHERE Code_regroupment=@Code AND Field=@Field", Liste_Parametre.ToArray())
                End If


            End If


            ' Calls whose Code is the literal "Update" skip the debug log line.
            If Not Code = "Update" Then

                Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Deleting TabVar row " & Code & ";" & Field & ";" & Value, 0)
            End If
            ' In the no-Code branch OBJ holds only the result of the Preference delete, so that
            ' statement alone decides the returned value.
            If OBJ Is Nothing Then
                Return False
            Else
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Deletes every TabVar row whose value starts with Value, across all groups and fields. Code
    ''' and Field only feed the log line and the "Update" check. For example, Value "ALERT" becomes
    ''' the pattern "ALERT%", and a Nothing Value becomes "%".
    ''' </summary>
    Public Function PurgeTabVarAlert(Optional ByVal Code As String = "", Optional ByVal Field As String = "", Optional ByVal Value As String = "") As Boolean

        Dim OBJ As Object
        Dim Liste_Parametre As New List(Of DbParameter)
        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"Value", If(Value, "") & "%"}
        })
        OBJ = Query("DELETE FROM TabVar WHERE value like @Value", Liste_Parametre.ToArray())

        If Not Code = "Update" Then
            Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Deleting TabVar row " & Code & ";" & Field & ";" & Value, 0)
        End If
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Deletes the whole Code_regroupment group. A Nothing Code becomes "", so only rows with an
    ''' empty group code are removed.
    ''' </summary>
    Public Function ClearTabVar(ByVal Code As String) As Boolean
        Dim OBJ As Object
        Dim Liste_Parametre As New List(Of DbParameter)
        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"Code", If(Code, "")}
        })
        OBJ = Query("DELETE FROM TabVar WHERE Code_regroupment=@Code", Liste_Parametre.ToArray())
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region

#Region "UPDATE"
    ''' <summary>
    ''' Name is untyped, and a Nothing Name becomes "". The group is fixed to the literal 'ALERT',
    ''' so only alert rows with that Field are removed.
    ''' </summary>
    Public Function RemoveAlert(ByVal Name) As Boolean
        Dim OBJ As Object
        Dim Liste_Parametre As New List(Of DbParameter)
        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"Name", If(Name, "")}
        })

        OBJ = Query("DELETE FROM TabVar WHERE Code_regroupment='ALERT'  AND Field=@Name", Liste_Parametre.ToArray())
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Remove Alert : " & Name, 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region

#Region "ADD"
    ''' <summary>
    ''' The parameters are untyped. UserName is lowercased through ToString before storing, so a
    ''' Nothing UserName raises NullReferenceException before any query runs.
    ''' </summary>
    Public Function AddUser(ByVal Id_Computer, ByVal UserName, ByVal Domain, ByVal LocalGroup, ByVal IP, ByVal DatePC, Optional ByVal pwdlastset = "", Optional ByVal Enabled = "") As Boolean
        Dim OBJ As Object
        Dim Liste_Parametre As New List(Of DbParameter)
        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"Id_computer", Id_Computer},
            {"User_name", UserName.ToString().ToLower()},
            {"Domain", Domain},
            {"LocalGroup", LocalGroup},
            {"IP", IP},
            {"datepc", DatePC},
            {"PasswordLastSet", pwdlastset},
            {"Enabled", Enabled}
        })

        OBJ = Query("INSERT INTO USER_LOCAL (Id_Computer,Domain,User_Name,LocalGroup, IP, Datepc, PasswordLastSet, Enabled) 
                    VALUES (@Id_computer,@Domain,@User_name,@LocalGroup, @IP, @datepc, @PasswordLastSet, @Enabled)", Liste_Parametre.ToArray())

        ' The log uses Escape on the original UserName, not the lowercased value that was stored.
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Insert new user ID_computer:" & Id_Computer & ";" & Escape(UserName), 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns SAM rows as DataType.SAM objects. The where and order texts are applied only when
    ''' Is_MSSQL is true; otherwise every row is returned in database order.
    ''' </summary>
    Public Function GetSAM(Optional ByVal where As String = "", Optional order As String = "") As List(Of ITAssetTool.DataType.SAM)
        Dim liste As New List(Of ITAssetTool.DataType.SAM)
        Dim SAM As ITAssetTool.DataType.SAM
        Dim _query As String = ""
        _query = "SELECT * FROM SAM"

        ' In Visual Basic, comparing a String with Nothing treats Nothing as "", so both Nothing
        ' and "" skip the clause. The text goes through ManagementDate.CleanDate and is then
        ' concatenated verbatim.
        If where <> Nothing AndAlso where.Trim.Length > 0 AndAlso Is_MSSQL Then
            _query = _query & " WHERE " & ManagementDate.CleanDate(where)
        End If

        If order <> Nothing AndAlso order.Trim.Length > 0 AndAlso Is_MSSQL Then
            _query = _query & " ORDER BY " & ManagementDate.CleanDate(order)
        End If


        ' The Try sits inside the Using, so the reader is still disposed after a failed row. Rows
        ' added before the failure stay in liste.
        Using reader As DbDataReader = QueryReaderStart(_query, Nothing)

            Try

                While reader.Read

                    ' Only core and Mode are converted with ToString, which turns DBNull into "".
                    ' The other columns reach the SAM constructor as raw values, DBNull included.
                    SAM = New ITAssetTool.DataType.SAM _
                                    (reader.Item("Id_SAM"),
                                    reader.Item("Filter"),
                                    reader.Item("Status"),
                                    reader.Item("Name"),
                                    reader.Item("Os"),
                                    reader.Item("Description"),
                                    reader.Item("Type"),
                                    reader.Item("multiplier"),
                                    reader.Item("core").ToString,
                                    reader.Item("Mode").ToString)

                    liste.Add(SAM)
                End While


            Catch ex As Exception
                MsgBox("An error occured getting SAM from the database")
                Logger.Log(Logger.ErrorLevel.LOG_ERR, "GetSAM Exception on " & _query & ";" & ex.Message, 0)
            End Try

        End Using

        Return liste

    End Function

    ''' <summary>
    ''' Unlike GetSAM, the where clause is applied on any database type. It is passed through
    ''' CleanDate with its second argument set to False.
    ''' </summary>
    Public Function GetReference(Optional ByVal where As String = "") As List(Of ITAssetTool.DataType.Reference)
        Dim liste As New List(Of ITAssetTool.DataType.Reference)
        Dim Reference As ITAssetTool.DataType.Reference
        Dim _query As String = ""
        ' color is not reset per row. An Alert text other than the four checked below keeps the
        ' previous row's value, or False on the first row.
        Dim color As Boolean

        _query = "SELECT * FROM Reference"

        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            _query = _query & " WHERE " & ManagementDate.CleanDate(where, False)
        End If

        Using reader As DbDataReader = QueryReaderStart(_query, Nothing)

            Try

                While reader.Read

                    ' A NULL Alert gives False. "Green" or "Attention" gives True, and "Disable"
                    ' or "Purchased" gives False, all compared after Trim.
                    If IsDBNull(reader.Item("Alert")) Then
                        color = False
                    Else
                        If Trim(reader.Item("Alert")) = "Green" Or Trim(reader.Item("Alert")) = "Attention" Then
                            color = True
                        End If
                        If Trim(reader.Item("Alert")) = "Disable" Or Trim(reader.Item("Alert")) = "Purchased" Then
                            color = False
                        End If

                    End If

                    ' Note and NotCount are converted with ToString, so NULL becomes "". The color
                    ' flag is computed from Alert and is not a column of its own.
                    Reference = New ITAssetTool.DataType.Reference _
                                    (reader.Item("Id_Reference"),
                                    reader.Item("Id_SAM"),
                                    reader.Item("Qty"),
                                    reader.Item("Purchase"),
                                    reader.Item("Expry"),
                                    reader.Item("ContractNumber"),
                                    reader.Item("Vendor"),
                                    reader.Item("PurchaseCost"),
                                    reader.Item("Note").ToString,
                                    reader.Item("NotCount").ToString,
                                    color)

                    liste.Add(Reference)
                End While


            Catch ex As Exception
                MsgBox("An error occured getting references from the database")
                Logger.Log(Logger.ErrorLevel.LOG_ERR, "GetReference Exception on " & _query & ";" & ex.Message, 0)
            End Try

        End Using

        Return liste

    End Function

    ''' <summary>
    ''' Every field is passed as a string, including Multiplier and Core. Id_SAM is not supplied by
    ''' this insert.
    ''' </summary>
    Public Function AddSAM(ByVal Filter As String, ByVal Status As String, ByVal Name As String, ByVal Os As String, ByVal Description As String, ByVal Type As String, ByVal Multiplier As String, ByVal Core As String, ByVal Mode As String) As Boolean
        Dim OBJ As Object
        Dim Liste_Parametre As New List(Of DbParameter)
        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"Filter", Filter},
            {"Status", Status},
            {"Name", Name},
            {"Os", Os},
            {"Description", Description},
            {"Type", Type},
            {"Multiplier", Multiplier},
            {"Core", Core},
            {"Mode", Mode}
        })


        OBJ = Query("INSERT INTO SAM (Filter,Status,Name,Os,Description,Type,Multiplier,Core,Mode) 
                    VALUES (@Filter,@Status,@Name,@Os,@Description,@Type,@Multiplier,@Core,@Mode)", Liste_Parametre.ToArray())

        ' The log line embeds its own timestamp formatted as yyyy-MM-dd-HH:mm ahead of the SAM
        ' name, type and description.
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, String.Format("{0:yyyy-MM-dd-HH:mm} : Insert SAM {1}", DateTime.Now, "SAM:" & Name & ";" & Type & ";" & Description), 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Costs arrive as strings and are stored as integers after CInt. Purchase and Expry are stored
    ''' as epoch numbers.
    ''' </summary>
    Public Function AddReference(ByVal id_SAM As Integer, ByVal Qty As Integer, ByVal Purchase As DateTime, ByVal Expry As DateTime, ByVal ContractNumber As String, ByVal Vendor As String, ByVal purchasecost As String, ByVal mantenancecost As String, ByVal Note As String, ByVal InvoiceReference As String, ByVal NotCount As Boolean) As Boolean
        Dim OBJ As Object
        Dim Liste_Parametre As New List(Of DbParameter)

        ' An empty cost becomes the string "0" so CInt does not fail on it. Non-numeric text still
        ' makes CInt throw, and "12.6" is rounded to 13.
        If mantenancecost = "" Then mantenancecost = 0
        If purchasecost = "" Then purchasecost = 0

        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"id_SAM", id_SAM},
            {"Qty", Qty},
            {"Purchase", ManagementDate.DateTimeToEpoch(Purchase)},
            {"Expry", ManagementDate.DateTimeToEpoch(Expry)},
            {"ContractNumber", ContractNumber},
            {"Vendor", Vendor},
            {"PurchaseCost", CInt(purchasecost)},
            {"MantenanceCost", CInt(mantenancecost)},
            {"Note", Note},
            {"InvoiceReference", InvoiceReference},
            {"NotCount", NotCount}
        })

        OBJ = Query("INSERT INTO Reference (Id_SAM,Qty,Purchase,Expry,ContractNumber,Vendor,PurchaseCost,MantenanceCost,Note,InvoiceReference,NotCount) 
                    VALUES (@id_SAM,@Qty,@Purchase,@Expry,@ContractNumber,@Vendor,@PurchaseCost,@MantenanceCost,@Note,@InvoiceReference,@NotCount)", Liste_Parametre.ToArray())

        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, String.Format("{0:yyyy-MM-dd-HH:mm} : Insert SAM {1}", DateTime.Now, "Reference id_SAM:" & id_SAM & ";" & Qty), 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region
#Region "UPDATE"
    ''' <summary>
    ''' The row is found by id_SAM together with OldContractNumber, so the contract number itself
    ''' can change. LicenceSam is written to the InvoiceReference column. Unlike AddReference, the
    ''' costs and NotCount go in as strings, with Nothing replaced by "".
    ''' </summary>
    Public Function UpdateReference(ByVal id_SAM As Integer, ByVal Qty As Integer, ByVal Purchase As DateTime, ByVal Expry As DateTime, ByVal ContractNumber As String, ByVal Vendor As String, ByVal purchasecost As String, ByVal mantenancecost As String, ByVal Note As String, ByVal LicenceSam As String, ByVal OldContractNumber As String, ByVal NotCount As String) As Boolean
        Dim OBJ As Object
        Dim Liste_Parametre As New List(Of DbParameter)
        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"Qty", Qty},
            {"Purchase", ManagementDate.DateTimeToEpoch(Purchase)},
            {"Expry", ManagementDate.DateTimeToEpoch(Expry)},
            {"ContractNumber", If(ContractNumber, "")},
            {"Vendor", If(Vendor, "")},
            {"PurchaseCost", If(purchasecost, "")},
            {"MantenanceCost", If(mantenancecost, "")},
            {"Note", If(Note, "")},
            {"LicenceSam", If(LicenceSam, "")},
            {"NotCount", If(NotCount, "")},
            {"id_SAM", id_SAM},
            {"OldContractNumber", If(OldContractNumber, "")}
        })
        OBJ = Query("UPDATE Reference SET Qty=@Qty, Purchase=@Purchase, Expry=@Expry" _
                    & ", ContractNumber=@ContractNumber, Vendor=@Vendor, PurchaseCost=@PurchaseCost" _
                    & ", MantenanceCost=@MantenanceCost, Note=@Note, InvoiceReference=@LicenceSam, NotCount=@NotCount WHERE Id_SAM=@id_SAM AND ContractNumber=@OldContractNumber", Liste_Parametre.ToArray())
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Update Reference SAM id_SAM:" & id_SAM & ";" & ContractNumber, 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "DELETE"
    ''' <summary>
    ''' A Nothing ContractNumber deletes every reference of the SAM. An empty string deletes only
    ''' rows whose ContractNumber is "".
    ''' </summary>
    Public Function DeleteReference(ByVal id_SAM As Integer, ByVal ContractNumber As String) As Boolean
        Dim OBJ As Object
        Dim Liste_Parametre As New List(Of DbParameter)
        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"id_SAM", id_SAM},
            {"ContractNumber", If(ContractNumber, "")}
        })

        If Not ContractNumber Is Nothing Then
            OBJ = Query("DELETE FROM Reference WHERE Id_SAM=@id_SAM AND ContractNumber=@ContractNumber", Liste_Parametre.ToArray())
        Else
            OBJ = Query("DELETE FROM Reference WHERE Id_SAM=@id_SAM", Liste_Parametre.ToArray())
        End If

        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Deleting Reference SAM id_SAM:" & id_SAM & ";" & ContractNumber, 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' where is placed verbatim after "Filter = ", so the caller supplies the complete SQL literal,
    ''' quotes included. The Boolean result is returned boxed as Object.
    ''' </summary>
    Public Function DeleteDisplay(ByVal where As String) As Object
        Dim OBJ As Object
        OBJ = Query("DELETE FROM Display WHERE Filter = " & where)
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Deleting Display : " & where, 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region
#Region "UPDATE"

    ''' <summary>
    ''' ID is matched against Id_SAM. Os is not among the updated columns, so it keeps the value set
    ''' by AddSAM. Nothing arguments are written as "".
    ''' </summary>
    Public Function UpdateSAM(ByVal Filter As String, ByVal Status As String, ByVal Name As String, ByVal Description As String, ByVal Type As String, ByVal Multiplier As String, Core As String, mode As String, ByVal ID As String) As Boolean
        Dim OBJ As Object
        Dim Liste_Parametre As New List(Of DbParameter)
        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"Filter", If(Filter, "")},
            {"Status", If(Status, "")},
            {"Name", If(Name, "")},
            {"Description", If(Description, "")},
            {"Type", If(Type, "")},
            {"Multiplier", If(Multiplier, "")},
            {"Core", If(Core, "")},
            {"Mode", If(mode, "")},
            {"ID", If(ID, "")}
        })
        OBJ = Query("UPDATE SAM SET Filter=@Filter, Status=@Status" _
                    & ", Name=@Name, Description=@Description, Type=@Type" _
                    & ", Multiplier=@Multiplier, Core=@Core, Mode=@Mode WHERE Id_SAM=@ID", Liste_Parametre.ToArray())
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Update sam SAM :" & Name & ";" & Type & ";" & Description, 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region

#Region "ADD"
    ''' <summary>
    ''' Date is always the current time converted to epoch, bound through the parameter named
    ''' datepc.
    ''' </summary>
    Public Function AddNote(ByVal ID_Computer As String, ByVal DBTable As String, ByVal type As String, ByVal Message As String) As Boolean
        Dim OBJ As Object
        Dim Liste_Parametre As New List(Of DbParameter)

        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"ID_Computer", ID_Computer},
            {"DBTable", DBTable},
            {"Type", type},
            {"Message", Message},
            {"datepc", ManagementDate.DateTimeToEpoch(Now)}
        })

        OBJ = Query("INSERT INTO Note (ID_Computer,DBTable, Type, Message, Date) 
                    VALUES (@ID_Computer,@DBTable,@Type,@Message, @datepc)", Liste_Parametre.ToArray())
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Insert new Note for ID_computer:" & ID_Computer & ";" & DBTable & ";" & type, 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Inserts without checking whether the Filter already exists. DeleteExclusion and
    ''' UpdateExclusion find rows by Filter through AlreadyExist.
    ''' </summary>
    Public Function AddExclusion(ByVal Filter As String, ByVal Status As String, ByVal Enviroment As String, ByVal Custom As String) As Boolean
        Dim OBJ As Object
        Dim Liste_Parametre As New List(Of DbParameter)
        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"Filter", Filter},
            {"Status", Status},
            {"Enviroment", Enviroment},
            {"Custom", Custom}
        })

        OBJ = Query("INSERT INTO exclusion (Filter,Status,Enviroment, Custom)
                    VALUES (@Filter,@Status,@Enviroment,@Custom)", Liste_Parametre.ToArray())
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Insert new Exclusion : " & Filter & ";" & Status & ";" & Enviroment, 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Resolves Filter to an ID_Exclusion with AlreadyExist and deletes only when the ID is
    ''' positive. Otherwise it shows a message box, OBJ stays Nothing and the result is False.
    ''' </summary>
    Public Function DeleteExclusion(ByVal Filter) As Boolean

        Dim OBJ As Object = Nothing
        Dim Liste_Parametre As New List(Of DbParameter)
        Dim ID As Integer = AlreadyExist(TableList.Exclusion, "Filter = @Filter", New Dictionary(Of String, Object) From {
            {"Filter", Filter}}, Nothing)

        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"ID_Exclusion", ID}
        })

        Dim stringexclusion = "DELETE FROM exclusion WHERE ID_Exclusion = '" & ID & "'"

        If ID > 0 Then
            OBJ = Query(stringexclusion)
        Else
            MsgBox("ERROR with Delete exclusion")
        End If

        Logger.Log(Logger.ErrorLevel.LOG_INFO, "Delete Exclusion ", 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' The row is looked up by Old_filter, then its Filter and Status are replaced. Any ID other
    ''' than 0 runs the update, while DeleteExclusion requires an ID above 0. With ID 0 the result
    ''' is False.
    ''' </summary>
    Public Function UpdateExclusion(ByVal Filter As String, ByVal enable As String, ByVal Old_filter As String) As Boolean

        Dim OBJ As Object = Nothing
        Dim Liste_Parametre As New List(Of DbParameter)

        Dim ID As Integer = AlreadyExist(TableList.Exclusion, "Filter = @Filter", New Dictionary(Of String, Object) From {
            {"Filter", Old_filter}}, Nothing)

        If Not ID = 0 Then
            AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
                {"Filter", If(Filter, "")},
                {"Status", If(enable, "")}
            })

            OBJ = Query("UPDATE exclusion SET  Filter=@Filter, Status = @Status WHERE ID_Exclusion = " & ID, Liste_Parametre.ToArray())
        End If

        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "Update Exclusion " & Filter, 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region

#Region "DELETE"

    ''' <summary>
    ''' [date] goes through CDate and then DateTimeToEpoch. The delete matches that epoch together
    ''' with DBTable. AlreadyExist must return an ID above 0, otherwise a message box is shown and
    ''' False is returned.
    ''' </summary>
    Public Function DeleteNote(ByVal DBTable, ByVal [date]) As Boolean
        Dim OBJ As Object = Nothing
        Dim Liste_Parametre As New List(Of DbParameter)

        AddParameters(Liste_Parametre, New Dictionary(Of String, Object) From {
            {"DBTable", DBTable},
            {"Date", [date]}
        })

        Dim ID As Integer = AlreadyExist(TableList.Note, "Id_Note", New Dictionary(Of String, Object) From {
            {"DBTable", DBTable},
            {"Date", ManagementDate.DateTimeToEpoch(CDate([date]))}
        }, Nothing)

        Dim deleteNoteSql = "DELETE FROM Note WHERE DBTable = @DBTable AND Date = '" & ManagementDate.DateTimeToEpoch(CDate([date])) & "'"

        If ID > 0 Then
            OBJ = Query(deleteNoteSql, Liste_Parametre.ToArray())
        Else
            MsgBox("ERROR with Delete note")
        End If
        Logger.Log(Logger.ErrorLevel.LOG_INFO, "Delete Note", 0)
        If OBJ Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' where is appended verbatim, without CleanDate, and results are always ordered by Filter. A
    ''' read error shows a message box without logging and returns the exclusions read so far.
    ''' </summary>
    Public Function GetExclusion(Optional ByVal where = Nothing) As List(Of ITAssetTool.DataType.Exclusion)
        Dim _query As String = "SELECT * FROM exclusion"
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            _query = _query & " WHERE " & where
        End If
        _query = _query & " order by Filter"
        Dim liste As New List(Of ITAssetTool.DataType.Exclusion)
        Dim exclusion As ITAssetTool.DataType.Exclusion
        Using reader As DbDataReader = QueryReaderStart(_query, Nothing)
            Try

                While reader.Read

                    ' All five columns reach the Exclusion constructor as raw reader values.
                    exclusion = New ITAssetTool.DataType.Exclusion(reader.Item("ID_Exclusion"), reader.Item("Filter"), reader.Item("Status"), reader.Item("Enviroment"), reader.Item("Custom"))
                    liste.Add(exclusion)

                End While


            Catch ex As Exception
                MsgBox("ERROR with get Exclusion")

            End Try
        End Using
        Return liste


    End Function

#End Region

End Class
