' Manages login credential rows, purchase-date and warranty updates, schedule reads, first-scan
' dates, uninstall commands and the stored database version. Writes pass positional value arrays
' to Query with statement text taken from dictss_lib. Reads use QueryReaderStart with named
' parameters, log or swallow exceptions, and return a default or partly filled result.
' GetDbVersion also creates and seeds the version table when it finds none.
Imports System.Security.Cryptography
Imports System.Security.Policy
Imports System.Windows.Forms
Imports System.Data.Common
Imports CommonLibrary.ITAssetTool.DataType
Imports CommonLibrary.ITAssetTool
Partial Public Class Database

    ''' <summary>
    ''' Inserts or updates a credential keyed by dictss_lib.CredentialKeyWhere. Both statements
    ''' receive the same five values in the same order, so their placeholders must follow username,
    ''' password, type, enable, description.
    ''' </summary>
    Public Function SetCredential(username, Passwd, Tpy, Enable, Optional description = "") As Boolean
        Dim res
        Dim resex As Integer
        Dim identifiers As String = dictss_lib.CredentialKeyWhere
        Dim values As New Dictionary(Of String, Object) From {{dictss_lib.ColumnUsername, username}, {dictss_lib.ColumnPassword, Passwd}, {dictss_lib.ColumnType, Tpy}, {dictss_lib.ColumnEnable, Enable}, {dictss_lib.ColumnDescription, description}}
        resex = AlreadyExist(TableList.Login, identifiers, values, Nothing)

        ' A count of zero or less, or exactly 999999 from AlreadyExist, is treated as no match and
        ' takes the insert path.
        If resex <= 0 Or resex = 999999 Then
            res = Query(dictss_lib.CredentialInsertSql, New Object() {username, Passwd, Tpy, Enable, description})
        Else
            res = Query(dictss_lib.CredentialUpdateSql, New Object() {username, Passwd, Tpy, Enable, description})
        End If

        Logger.Log(Logger.ErrorLevel.LOG_INFO, dictss_lib.LogCredentialSet, 0)

        If res Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Runs the change statement with no existence check. It reports True whenever Query returns
    ''' something other than Nothing.
    ''' </summary>
    Public Function UpdateCredential(username, Passwd, Tpy, Enable, Optional Description = "") As Boolean

        Dim res As Object
        res = Query(dictss_lib.CredentialChangeSql, New Object() {username, Passwd, Tpy, Enable, Description})
        Logger.Log(Logger.ErrorLevel.LOG_INFO, dictss_lib.LogCredentialUpdated, 0)

        If res Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Query's result is assigned to a Boolean, so Nothing becomes False. The function has no
    ''' declared return type, so it returns that Boolean as Object.
    ''' </summary>
    Public Function UpdatePurchaseDate(Purchasedate, id)
        Dim res As Boolean
        res = Query(dictss_lib.PurchaseDateUpdateSql, New Object() {Purchasedate, id})
        Logger.Log(Logger.ErrorLevel.LOG_INFO, dictss_lib.LogPurchaseDateUpdated, 0)

        Return res
    End Function
    ''' <summary>
    ''' Same flow as UpdatePurchaseDate, with the warranty statement and log entry.
    ''' </summary>
    Public Function UpdateWarranty(Warranty, id)
        Dim res As Boolean
        res = Query(dictss_lib.WarrantyUpdateSql, New Object() {Warranty, id})
        Logger.Log(Logger.ErrorLevel.LOG_INFO, dictss_lib.LogWarrantyUpdated, 0)

        Return res
    End Function


    ''' <summary>
    ''' Deletes by username and type together, so one username can keep entries of other types.
    ''' </summary>
    Public Function DeleteCredential(username, Tpy) As Boolean
        Dim res As Object

        res = Query(dictss_lib.CredentialDeleteSql, New Object() {username, Tpy})
        Logger.Log(Logger.ErrorLevel.LOG_INFO, dictss_lib.LogCredentialDeleted, 0)

        If res Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Adds description to the match, so only the entry with that description is removed.
    ''' </summary>
    Public Function DeleteCredentialByDesc(username, Tpy, description) As Boolean
        Dim res As Object

        res = Query(dictss_lib.CredentialDeleteByDescSql, New Object() {username, Tpy, description})
        Logger.Log(Logger.ErrorLevel.LOG_INFO, dictss_lib.LogCredentialDeleted, 0)

        If res Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Runs the same delete statement and writes the same info log as DeleteCredential; only the
    ''' parameters are typed as String.
    ''' </summary>
    Public Function DeleteCredentialNoAudit(username As String, tpy As String) As Boolean
        Dim res As Object

        res = Query(dictss_lib.CredentialDeleteSql, New Object() {username, tpy})
        Logger.Log(Logger.ErrorLevel.LOG_INFO, dictss_lib.LogCredentialDeleted, 0)

        If res Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' With an empty id, every schedule is read. Otherwise dictss_lib.ScheduleIdCondition is
    ''' appended, and the id parameter is passed either way. An exception is logged with the SQL
    ''' text, and the rows read so far are returned.
    ''' </summary>
    Public Function Getschedule(Optional id As String = "") As List(Of SCHEDULE)

        Dim idCondition As String = dictin_common.A
        If id.ToString.Length > 0 Then
            idCondition = dictss_lib.ScheduleIdCondition
        End If
        Dim sql As String = dictss_lib.ScheduleSelect + idCondition
        ' The suffix is appended only when the assembled text lacks ScheduleSqlMarker, so it is
        ' never added twice.
        If Not sql.Contains(dictss_lib.ScheduleSqlMarker) Then sql += dictss_lib.ScheduleSqlSuffix
        Dim schedul As SCHEDULE
        Dim lsl As New List(Of SCHEDULE)
        Using reader As DbDataReader = QueryReaderStart(sql, New Dictionary(Of String, Object) From {{dictss_lib.ScheduleIdParameter, id}})
            Try
                While reader.Read()
                    Dim qta = reader.Item(dictss_lib.ScheduleColumnScon)
                    ' A column whose text equals dictin_common.A is replaced with 250 before the
                    ' SCHEDULE is built.
                    If qta.ToString = dictin_common.A Then
                        qta = 250
                    End If
                    ' Only column 8 is converted to text; the others are passed as raw reader
                    ' values, so DBNull reaches the constructor unchanged.
                    schedul = New SCHEDULE(reader.Item(dictss_lib.ScheduleColumn1), reader.Item(dictss_lib.ScheduleColumn2), reader.Item(dictss_lib.ScheduleColumn3), reader.Item(dictss_lib.ScheduleColumn4), reader.Item(dictss_lib.ScheduleColumn5), reader.Item(dictss_lib.ScheduleColumn6), reader.Item(dictss_lib.ScheduleColumn7), reader.Item(dictss_lib.ScheduleColumn8).ToString, qta)
                    lsl.Add(schedul)
                End While
            Catch ex As Exception
                Logger.Log(Logger.ErrorLevel.LOG_ERR, dictss_lib.LogScheduleError + sql + dictin_common.DB + ex.Message, 0)
            End Try
        End Using
        Return lsl
    End Function

    ''' <summary>
    ''' Picks the MSSQL or other statement by Is_MSSQL and keeps the last row's date. If no row is
    ''' read, it returns dictin_common.A. A DBNull date fails the String assignment; that is logged,
    ''' and the previous value is kept.
    ''' </summary>
    Public Function GetFirstScanDate(id_pc, id_SOFTWARE) As String
        Dim sql As String
        If Is_MSSQL Then
            sql = dictss_lib.FirstScanMssqlSelect & dictss_lib.FirstScanSoftwareIdCondition & dictss_lib.FirstScanMssqlEnd
        Else
            sql = dictss_lib.FirstScanSelect & dictss_lib.FirstScanSoftwareIdCondition & dictss_lib.FirstScanEnd
        End If

        Dim res As String = dictin_common.A
        Using reader As DbDataReader = QueryReaderStart(sql, New Dictionary(Of String, Object) From {{dictss_lib.FirstScanComputerParameter, id_pc}, {dictss_lib.FirstScanSoftwareIdParameter, id_SOFTWARE}})
            Try
                While reader.Read()
                    res = reader.Item(dictss_lib.FirstScanDateColumn)
                End While
            Catch ex As Exception
                Logger.Log(Logger.ErrorLevel.LOG_ERR, dictss_lib.LogFirstScanError + sql + dictin_common.DB + ex.Message, 0)
            End Try
        End Using
        Return res
    End Function

    ''' <summary>
    ''' Same as GetFirstScanDate, but matches the software by name instead of by id, and shares the
    ''' same closing text pieces.
    ''' </summary>
    Public Function GetFirstScanDateT(id_pc, SoftwareName) As String

        Dim sql As String
        If Is_MSSQL Then
            sql = dictss_lib.FirstScanByNameMssqlSelect & dictss_lib.FirstScanSoftwareNameCondition & dictss_lib.FirstScanMssqlEnd
        Else
            sql = dictss_lib.FirstScanByNameSelect & dictss_lib.FirstScanSoftwareNameCondition & dictss_lib.FirstScanEnd
        End If

        Dim res As String = dictin_common.A
        Using reader As DbDataReader = QueryReaderStart(sql, New Dictionary(Of String, Object) From {{dictss_lib.FirstScanComputerParameter, id_pc}, {dictss_lib.FirstScanSoftwareNameParameter, SoftwareName}})
            Try
                While reader.Read()
                    res = reader.Item(dictss_lib.FirstScanDateColumn)
                End While
            Catch ex As Exception
                Logger.Log(Logger.ErrorLevel.LOG_ERR, dictss_lib.LogFirstScanError + sql + dictin_common.DB + ex.Message, 0)
            End Try
        End Using
        Return res
    End Function
    ''' <summary>
    ''' Returns an Uninstall for the last matching row, or Nothing when no row is read or an
    ''' exception occurs. The ids are joined into the SQL as text, and computer must not be Nothing.
    ''' </summary>
    Public Function GetUninstallString(computer As Computer, ID_Software As Integer, Interactive As Boolean)
        Dim sql As String
        Dim id_pc = computer.Id
        If Not Is_MSSQL Then
            sql = dictss_lib.UninstallSelect + CStr(id_pc) + dictss_lib.UninstallSoftwareCondition + CStr(ID_Software) + dictss_lib.UninstallSelectEnd
        Else
            sql = dictss_lib.UninstallMssqlSelect + CStr(id_pc) + dictss_lib.UninstallSoftwareCondition + CStr(ID_Software) + dictss_lib.UninstallMssqlSelectEnd
        End If
        Dim result As Uninstall = Nothing
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            Try
                While reader.Read()
                    Dim Uninstallstring As String = reader.Item(dictss_lib.UninstallColumn)
                    ' Only for non-interactive calls whose string contains UninstallMarker is the
                    ' command rebuilt. Interactive calls pass the stored string through unchanged.
                    If Uninstallstring.ToString.ToLower.Contains(dictss_lib.UninstallMarker) And Not Interactive Then
                        Dim pattern2 As String
                        pattern2 = dictin_common.A
                        If Uninstallstring.ToLower.Contains(dictss_lib.UninstallMarker) Then
                            Dim ind = Uninstallstring.ToLower.IndexOf(dictss_lib.UninstallMarker)
                            ' Keeps the text starting 11 characters after the marker's position.
                            ' Example: a marker found at index 5 keeps everything from index 16
                            ' on.
                            pattern2 = Uninstallstring.Substring(ind + 11)
                            ' When the long switch appears, the first 9 characters of the kept
                            ' text are dropped; when the short switch appears, the first 3.
                            If pattern2.ToLower.Contains(dictss_lib.UninstallSwitchLong) Then
                                pattern2 = pattern2.Substring(9)
                            End If
                            If pattern2.ToLower.Contains(dictss_lib.UninstallSwitchShort) Then
                                pattern2 = pattern2.Substring(3)
                            End If

                        End If
                        ' Unless either skip marker is present, the command is rebuilt as start
                        ' text, the kept arguments, middle text and end text.
                        If Not Uninstallstring.ToString.ToLower.Contains(dictss_lib.UninstallSkipMarker1) And Not Uninstallstring.ToString.ToLower.Contains(dictss_lib.UninstallSkipMarker2) Then
                            Uninstallstring = dictss_lib.UninstallCommandStart
                            Uninstallstring = Uninstallstring + pattern2 + dictss_lib.UninstallCommandMiddle
                            Uninstallstring = Uninstallstring + dictss_lib.UninstallCommandEnd
                        End If

                    End If
                    result = New Uninstall(Uninstallstring, Interactive, computer.ComputerName)

                End While
            Catch ex As Exception
            End Try
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Returns the version as an Integer converted to String. When no version table is found, the
    ''' table is created and seeded with the application's version: its text with each
    ''' dictin_source.Dot replaced by dictin_common.A, converted to Integer by assignment.
    ''' </summary>
    Public Function GetDbVersion() As String
        Dim version As Integer = 0
        Dim sql As String
        Dim resultat As Integer = 0
        If Not Is_MSSQL Then
            sql = dictss_lib.VersionTableCountSql
            Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
                Try
                    While reader.Read()
                        resultat = reader.Item(dictss_lib.VersionTableCountColumn)
                    End While
                Catch ex As Exception

                End Try
            End Using
            ' A table count of zero, including when the count query fails, sends the non-MSSQL
            ' path to create and seed the table.
            If resultat = 0 Then
                version = My.Application.Info.Version.ToString.Replace(dictin_source.Dot, dictin_common.A)
                Query(dictss_lib.VersionTableCreateSql)
                Dim versionParameters As New List(Of DbParameter)
                AddParameter(versionParameters, dictss_lib.VersionParameterName, version)
                Query(dictss_lib.VersionInsertSql, versionParameters.ToArray)
            Else
                sql = dictss_lib.VersionSelectSql
                Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
                    Try
                        While reader.Read()
                            version = reader.Item(dictss_lib.VersionColumn)
                        End While
                    Catch ex As Exception
                        Console.WriteLine(Now & dictss_lib.LogVersionReadError & ex.ToString)
                    End Try
                End Using
            End If
        Else

            ' On MSSQL the version is read first. Any row sets resultat to 999, while an exception
            ' or no rows leaves it at 0.
            sql = dictss_lib.VersionSelectSql
            Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
                Try
                    While reader.Read()
                        version = reader.Item(dictss_lib.VersionColumn)
                        resultat = 999
                    End While

                Catch ex As Exception
                    resultat = 0

                End Try
            End Using
            If resultat = 0 Then
                sql = dictss_lib.VersionTableCountMssqlSql
                Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
                    Try
                        While reader.Read()
                            resultat = reader.Item(dictss_lib.VersionTableCountMssqlColumn)
                        End While
                    Catch ex As Exception
                        Console.WriteLine(Now & dictss_lib.LogVersionCheckError & ex.ToString)
                        resultat = 0
                    End Try
                End Using

                ' Whether or not the table count is zero, both branches run the create and insert
                ' statements and take the application's version.
                If resultat = 0 Then
                    version = My.Application.Info.Version.ToString.Replace(dictin_source.Dot, dictin_common.A)
                    Query(dictss_lib.VersionTableCreateMssqlSql)
                    Dim versionParameters As New List(Of DbParameter)
                    AddParameter(versionParameters, dictss_lib.VersionParameterName, version)
                    Query(dictss_lib.VersionInsertSql, versionParameters.ToArray)
                Else
                    version = My.Application.Info.Version.ToString.Replace(dictin_source.Dot, dictin_common.A)
                    Query(dictss_lib.VersionTableCreateMssqlSql)
                    Dim versionParameters As New List(Of DbParameter)
                    AddParameter(versionParameters, dictss_lib.VersionParameterName, version)
                    Query(dictss_lib.VersionInsertSql, versionParameters.ToArray)
                End If
            End If

        End If
        Return version
    End Function

End Class
