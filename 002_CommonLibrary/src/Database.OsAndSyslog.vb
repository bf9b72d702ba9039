' Stores and reads per-computer inventory records (printers, operating system, shares and
' services) and builds or runs syslog-related statements for the Database class. The write methods
' follow one shape: they load values into DbParameter objects through AddParameters, or splice
' escaped values into SQL text, then run Query, write a debug log line and turn a Nothing result
' into False. AddOS and AddShare first ask AlreadyExist whether a matching row exists, then choose
' between an insert and an update. The read methods pick their starting SELECT by Is_MSSQL, append
' an optional filter, ordering and limit, and map each DbDataReader row to a data object.
' AddProcess, AddProcessApproved and AddSyslog only return SQL text and do not execute it
' themselves.
Imports System.Data.Common
Imports CommonLibrary.ITAssetTool.DataType

Partial Public Class Database

    ''' <summary>
    '''  Ajoute un Imprimante dans la table COMPUTER_DEVICE_PRINTER
    ''' </summary>
    ''' <param name="Id_Computer">Id du PC </param>
    ''' <param name="Name">le Nom de l'imprimante</param>
    ''' <param name="datepc">Date Trame</param>
    ''' <returns>True or False</returns>
    Public Function AddPrinter(ByVal Id_Computer, ByVal Name, ByVal Description, ByVal Location, ByVal Status, ByVal Port, ByVal Network, ByVal SharedName,
                               ByVal DriverVersion, ByVal DefaultA, ByVal datepc) As Boolean
        Dim _dbparams As List(Of DbParameter) = New List(Of DbParameter)
        ' Eleven values travel as parameters keyed by the ur.KEY_* names. DefaultA is passed
        ' through ToString, so a Boolean argument is sent in its text form.
        AddParameters(_dbparams, New Dictionary(Of String, Object) From {
            {ur.KEY_ID_COMPUTER, Id_Computer},
            {ur.KEY_NAME, Name},
            {ur.KEY_DESCRIPTION, Description},
            {ur.KEY_LOCATION, Location},
            {ur.KEY_STATUS, Status},
            {ur.KEY_PORT, Port},
            {ur.KEY_NETWORK, Network},
            {ur.KEY_SHARED_NAME, SharedName},
            {ur.KEY_DRIVER_VERSION, DriverVersion},
            {ur.KEY_DEFAULT, DefaultA.ToString},
            {ur.KEY_DATEPC, datepc}
        })
        Dim obj = Query(ur.SQL_INSERT_COMPUTER_DEVICE_PRINTER, _dbparams.ToArray)
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.QUERY_DEVICE_PRINTER & Id_Computer & ur.SEP_2 & Name, 0)
        ' Success means only that Query returned a non-Nothing object. The returned value itself
        ' is never inspected.
        If obj Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' AddOs : Insert un enregistrment d'OS dans la table COMPUTER_OS
    ''' </summary>
    ''' <param name="Id_Computer">Id du PC </param>
    ''' <param name="os">Objet Os</param>
    ''' <param name="DatePC">Date trame</param>
    ''' <returns>True or False</returns>
    Public Function AddOS(ByVal Id_Computer As Long, ByVal os As ITAssetTool.DataType.IATOperatingSystem, ByVal DatePC As Integer) As Boolean
        Dim obj
        ' AlreadyExist is checked for this host id alone, and its result goes through CInt. Zero
        ' or below inserts a new OS row; any positive count updates the existing row. This keeps
        ' one OS row per computer across repeated calls.
        If CInt(AlreadyExist(TableList.OperatingSystem, ur.TABLE_OS_HOST, New Dictionary(Of String, Object) From {
            {ur.KEY_HOST_ID, Id_Computer}
        }, Nothing)) <= 0 Then
            Dim _dbparams As List(Of DbParameter) = New List(Of DbParameter)
            ' The Windows directory is upper-cased before it is bound for the insert.
            AddParameters(_dbparams, New Dictionary(Of String, Object) From {
            {ur.KEY_ID_COMPUTER, Id_Computer},
            {ur.KEY_NAME_OS, os.NameOS},
            {ur.KEY_BIT, os.BitOS},
            {ur.KEY_VERSION, os.VersionOS},
            {ur.KEY_WINDOWS_DIR, os.WindowsDir.ToString.ToUpper},
            {ur.KEY_KEY, os.OSKey},
            {ur.KEY_DATEPC, DatePC}
            })
            obj = Query(ur.SQL_INSERT_COMPUTER_OS, _dbparams.ToArray)
            Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.QUERY_OS_ADD & Id_Computer & ur.SEP & os.NameOS, 0)
        Else
            ' The update statement is built as text. The string fields (name, version, Windows
            ' directory, key) go through Escape, while BitOS, DatePC and Id_Computer are
            ' concatenated as they are. The row is located by Id_Computer.
            obj = Query(ur.SQL_EQU_0 & DatePC & ur.SQL_UPDATE_COMPUTER_OS_3 & Escape(os.NameOS) & ur.SQL_UPDATE_COMPUTER_OS_4 & os.BitOS & ur.SQL_UPDATE_COMPUTER_OS_5 & Escape(os.VersionOS) & ur.SQL_UPDATE_COMPUTER_OS_6 & Escape(os.WindowsDir) & ur.SQL_UPDATE_COMPUTER_OS_7 & Escape(os.OSKey) & ur.SQL_UPDATE_COMPUTER_OS_8 & Id_Computer & ur.SQL_UPDATE_COMPUTER_OS_9)
            Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.QUERY_OS_UPDATE & Id_Computer, 0)
        End If
        If obj Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' AddShare : Insert un enregistrment de Share dans la table COMPUTER_DEVICE_SHARE
    ''' </summary>
    ''' <param name="Id_Computer">Id du PC </param>
    ''' <param name="name">Nom du Share</param>
    ''' <param name="Description">Description du share</param>
    ''' <param name="Folder">Nom du folder partagé</param>
    ''' <param name="DatePC">Date de la trame</param>
    ''' <returns>bool</returns>
    Public Function AddShare(ByVal Id_Computer As Long, ByVal name As String, ByVal Description As String, ByVal Folder As String, ByVal DatePC As Integer) As Boolean
        Dim obj
        ' Existence is keyed on computer id, escaped share name and DatePC together. For example,
        ' computer 5 reporting share DOCS at date 100 inserts a row the first time and updates it
        ' on a repeat call with the same three values. A report at date 101 finds no match and
        ' inserts a second row.
        If CInt(AlreadyExist(TableList.Share, ur.SQL_FIND_SHARE_1 & Id_Computer & ur.SQL_FIND_SHARE_2 & Escape(name) & ur.SQL_FIND_SHARE_3 & DatePC & ur.SQL_UPDATE_COMPUTER_OS_9, Nothing, Nothing)) <= 0 Then
            Dim _dbparams As List(Of DbParameter) = New List(Of DbParameter)
            AddParameters(_dbparams, New Dictionary(Of String, Object) From {
            {ur.KEY_ID_COMPUTER, Id_Computer},
            {ur.KEY_NAME, name},
            {ur.KEY_DESCRIPTION, Description},
            {ur.KEY_FOLDER, Folder},
            {ur.KEY_DATEPC, DatePC}
            })
            obj = Query(ur.SQL_INSERT_COMPUTER_DEVICE_SHARE, _dbparams.ToArray)
            Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.QUERY_DEVICE_SHARE & Id_Computer & ur.SEP & name, 0)
        Else
            ' The update rewrites DatePC, description and folder on the row that matches the
            ' computer id and share name.
            obj = Query(ur.SQL_UPDATE_COMPUTER_DEVICE_SHARE_1 & DatePC & ur.SQL_UPDATE_COMPUTER_DEVICE_SHARE_2 & Escape(Description) & ur.SQL_UPDATE_COMPUTER_DEVICE_SHARE_3 & Escape(Folder) & ur.SQL_UPDATE_COMPUTER_OS_8 & Id_Computer & ur.SQL_UPDATE_COMPUTER_DEVICE_SHARE_4 & Escape(name) & ur.SQL_UPDATE_COMPUTER_OS_9)
            Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.QUERY_DEVICE_SHARE_UPDATE & Id_Computer, 0)
        End If
        If obj Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Recupere un tableau de IATOperatingSystem contenant tout les OS
    ''' </summary>
    ''' <returns>Array</returns>
    Public Function GetOs(Optional ByVal where = Nothing, Optional ByVal Order = Nothing) As IATOperatingSystem()
        Dim strSQL As String = ur.SQL_NULL
        ' The two Is_MSSQL tests are complementary, so exactly one starting SELECT is kept.
        If Not Is_MSSQL Then strSQL = ur.SQL_SELECT_COMPUTER_OS_1
        If (Is_MSSQL) Then strSQL = ur.SQL_SELECT_COMPUTER_OS_2
        ' A filter is added only when the value reached through the late-bound CallByName chain
        ' (member ur.WHERE_MEMBER_1, then ur.WHERE_MEMBER_2) is above zero. If where is set but
        ' that value is zero or less, neither the filter nor the no-filter suffix from the Else
        ' branch is appended.
        If where <> Nothing Then
            If CallByName(CallByName(where, ur.WHERE_MEMBER_1, CallType.Get), ur.WHERE_MEMBER_2, CallType.Get) > 0 Then
                If Not Is_MSSQL Then
                    ' Only the non-MSSQL path gives ManagementDate.GetWhere a second argument; the
                    ' MSSQL path passes Nothing there.
                    strSQL &= ur.SQL_FIND_B & ManagementDate.GetWhere(CStr(where), ur.SQL_SELECT_COMPUTER_OS_3, False)
                    strSQL &= ur.SQL_SELECT_COMPUTER_OS_4
                Else
                    strSQL &= ur.SQL_FIND_B & ManagementDate.GetWhere(CStr(where), Nothing, False)
                    strSQL &= ur.SQL_SELECT_COMPUTER_OS_5
                End If
            End If
        Else
            If Not Is_MSSQL Then strSQL &= ur.SQL_SELECT_COMPUTER_OS_6
            If (Is_MSSQL) Then strSQL &= ur.SQL_SELECT_COMPUTER_OS_7
        End If
        If Not Is_MSSQL Then strSQL &= ur.SQL_SELECT_COMPUTER_OS_8
        ' The SQL is lower-cased before searching for ur.SQL_ORDER_BY_SEARCH, so Order is appended
        ' only when no ordering text is present yet and a caller supplied one. This avoids a
        ' second ordering clause.
        If Not strSQL.ToString.ToLower.Contains(ur.SQL_ORDER_BY_SEARCH) AndAlso Order IsNot Nothing Then strSQL = strSQL & ur.SQL_ORDER_BY_2 & Order
        Dim list As ArrayList = New ArrayList()
        Using reader As DbDataReader = QueryReaderStart(strSQL, Nothing)
            Try
                While reader.Read
                    Dim Os As IATOperatingSystem = New IATOperatingSystem(reader.Item(ur.KEY_ID), reader.Item(ur.COL_OS_NAME), reader.Item(ur.COL_OS_VERSION), reader.Item(ur.COL_OS_KEY), reader.Item(ur.COL_OS_BIT), reader.Item(ur.COL_OS_WINDOWS_DIR), reader.Item(ur.COL_DATEPC), -1)
                    Dim Already As Boolean = False
                    ' A row is skipped when an already kept entry has the same name, computer,
                    ' key, version and date. Bit and Windows directory are not compared, so rows
                    ' that differ only in those fields collapse into the first one. The scan is
                    ' linear for each row.
                    For Each currentos As IATOperatingSystem In list
                        If currentos.NameOS = Os.NameOS AndAlso currentos.Id_Computer = Os.Id_Computer AndAlso currentos.OSKey = Os.OSKey AndAlso currentos.VersionOS = Os.VersionOS AndAlso currentos.OPSDate = Os.OPSDate Then
                            Already = True
                        End If
                    Next
                    If (Already = False) Then
                        list.Add(Os)
                    End If
                End While
            Catch ex As Exception
                ' A read error shows a message box and ends the loop, but the rows gathered so far
                ' are still returned.
                MsgBox(ur.LOG_ERROR_FETCH)
            End Try
        End Using
        Return list.ToArray(GetType(IATOperatingSystem))
    End Function
    Private Function AddProcessApproved(ByVal Id_Computer, ByVal Name, ByVal Memory, ByVal DatePC) As String
        Dim obj
        ' The process name is lower-cased and escaped; Id_Computer, Memory and DatePC are spliced
        ' in as given. Only the first and last fragments differ from AddProcess, which selects the
        ' approved variant of the statement.
        obj = ur.SQL_NULL & ur.SQL_INSERT_COMPUTER_PROCESS_APPROVED_1 & Id_Computer & ur.SQL_INSERT_COMPUTER_PROCESS_2 & Escape(Name.ToString.ToLower) & ur.SQL_INSERT_COMPUTER_PROCESS_3 & Memory & ur.SQL_INSERT_COMPUTER_PROCESS_4 & DatePC & ur.SQL_INSERT_COMPUTER_PROCESS_APPROVED_5
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.QUERY_PROCESS_ADD & Id_Computer & ur.SEP & Name, 0)
        Return obj
    End Function
    Private Function AddProcess(ByVal Id_Computer, ByVal Name, ByVal Memory, ByVal DatePC) As String
        Dim obj
        ' Same layout as AddProcessApproved, using the non-approved opening and closing fragments.
        obj = ur.SQL_NULL & ur.SQL_INSERT_COMPUTER_PROCESS_1 & Id_Computer & ur.SQL_INSERT_COMPUTER_PROCESS_2 & Escape(Name.ToString.ToLower) & ur.SQL_INSERT_COMPUTER_PROCESS_3 & Memory & ur.SQL_INSERT_COMPUTER_PROCESS_4 & DatePC & ur.SQL_INSERT_COMPUTER_PROCESS_5
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.QUERY_PROCESS_ADD & Id_Computer & ur.SEP & Name, 0)
        Return obj
    End Function

    ''' <summary>
    ''' Renvoie la requête SQL d'insertion d'un syslog
    ''' </summary>
    Public Function AddSyslog(ByVal Source, ByVal Facility, ByVal Level, ByVal priority, ByVal Message, ByVal DatePC) As String
        Dim obj
        obj = ur.SQL_NULL & ur.SQL_INSERT_SYSLOG_1 & Source & ur.SQL_INSERT_COMPUTER_OS_4 & Facility & ur.SQL_INSERT_COMPUTER_OS_4 & Level & ur.SQL_INSERT_COMPUTER_OS_4 & priority & ur.SQL_INSERT_COMPUTER_OS_4 & Escape(Message) & ur.SQL_INSERT_COMPUTER_OS_5 & DatePC & ur.SQL_INSERT_SYSLOG_2
        ' A message of 65535 characters or more is cut to its first 65530 before the debug line
        ' below. For example, a 70000-character message is logged as 65530 characters.
        If Message.ToString.Length >= 65535 Then
            Message = Message.ToString.Substring(0, 65530)
        End If

        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.QUERY_ADD_SYSLOG & Source & ur.SEP & Message, 190)
        Return obj
    End Function

    ''' <summary>
    ''' The result is returned as the String from CStr(True) or CStr(False), not as a Boolean.
    ''' Template defaults to False when omitted.
    ''' </summary>
    Public Function AddSyslogConfig(ByVal Description, ByVal IdGroup, ByVal Enabled, ByVal RegEx, ByVal Colums, ByVal Sync, Optional ByVal Template = False) As String
        Dim _dbparams As List(Of DbParameter) = New List(Of DbParameter)
        AddParameters(_dbparams, New Dictionary(Of String, Object) From {
            {ur.KEY_DESCRIPTION, Description},
            {ur.KEY_GROUP_ID, IdGroup},
            {ur.KEY_ENABLED, Enabled},
            {ur.KEY_REGEX, RegEx},
            {ur.KEY_COLUMNS, Colums},
            {ur.KEY_TEMPLATE, Template},
            {ur.KEY_SYNC, Sync}
        })
        Dim obj As String
        obj = Query(ur.SQL_SYSLOG_CONFIG_INSERT, _dbparams.ToArray)
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.QUERY_SYSLOG_CONFIG_ADD & Description & ur.SEP_2 & RegEx, 0)
        If obj Is Nothing Then
            Return CStr(False)
        Else
            Return CStr(True)
        End If
    End Function

    Public Function UpdateSyslogConfig(ByVal Description, ByVal IdGroup, ByVal Enabled, ByVal RegEx, ByVal Colums, ByVal Sync, Optional ByVal template = "False") As String
        Dim obj As String
        obj = ur.SQL_NULL
        Dim _dbparams As List(Of DbParameter) = New List(Of DbParameter)
        AddParameters(_dbparams, New Dictionary(Of String, Object) From {
            {ur.KEY_DESCRIPTION, Description},
            {ur.KEY_GROUP_ID, IdGroup},
            {ur.KEY_ENABLED, Enabled},
            {ur.KEY_REGEX, RegEx},
            {ur.KEY_COLUMNS, Colums},
            {ur.KEY_TEMPLATE, template},
            {ur.KEY_SYNC, Sync}
        })
        ' The default for template is the text "False", so the second statement runs unless a
        ' caller explicitly passes Nothing, which selects ur.SQL_SYSLOG_CONFIG_UPDATE_1.
        If template Is Nothing Then
            obj = Query(ur.SQL_SYSLOG_CONFIG_UPDATE_1, _dbparams.ToArray)
        Else
            obj = Query(ur.SQL_SYSLOG_CONFIG_UPDATE_2, _dbparams.ToArray)
        End If
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.QUERY_SYSLOG_CONFIG_UPDATE & Description & ur.SEP_2 & RegEx, 0)
        If obj Is Nothing Then
            Return CStr(False)
        Else
            Return CStr(True)
        End If
    End Function

    Public Function UpdateSyslogConfigColum(ByVal IdGroup, ByVal Colums) As String
        Dim obj As String
        ' IdGroup and Colums are concatenated into the statement without Escape.
        obj = Query(ur.SQL_SYSLOG_CONFIG_LINK_COLUM_1 & IdGroup & ur.SQL_SYSLOG_CONFIG_LINK_COLUM_2 & Colums & ur.SQL_UPDATE_COMPUTER_OS_9)
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ur.QUERY_SYSLOG_CONFIG_LINK_COLUM & IdGroup & ur.SEP_2 & Colums, 0)

        If obj Is Nothing Then
            Return CStr(False)
        Else
            Return CStr(True)
        End If
    End Function
    Public Function GetService(Optional ByVal where = Nothing, Optional ByVal limit = 99999, Optional ByVal Order = "") As Service()
        Dim strSQL As String = ur.SQL_SELECT_COMPUTER_SERVICE_1
        If Not Is_MSSQL Then
            strSQL = ur.SQL_SELECT_COMPUTER_SERVICE_1
        End If

        ' On MSSQL the row limit is embedded near the start of the statement, so the default 99999
        ' caps rows there. Other engines append the limit at the end instead.
        If (Is_MSSQL) Then
            strSQL = ur.SQL_SELECT_COMPUTER_SERVICE_3 & limit & ur.SQL_SELECT_COMPUTER_SERVICE_4
        End If

        If where <> Nothing Then

            ' Same gate as GetOs: the filter is appended only when the CallByName chain on where
            ' yields a value above zero.
            If CallByName(CallByName(where, ur.WHERE_MEMBER_1, CallType.Get), ur.WHERE_MEMBER_2, CallType.Get) > 0 Then
                strSQL = strSQL & ur.SQL_FIND_B & ManagementDate.GetWhere(CStr(where), ur.SQL_SELECT_SERVICE_COMPUTER_2, False)
            End If
        End If

        If Order.ToString().Length > 0 Then
            strSQL = strSQL & ur.SQL_ORDER_BY & Order
        End If

        ' Both operands of And are evaluated. With limit 0 or below, non-MSSQL queries carry no
        ' limit at all, while the MSSQL head still contains the number.
        If (limit > 0 And Not Is_MSSQL) Then
            strSQL = strSQL & ur.SQL_SELECT_COMPUTER_SERVICE_5 & limit
        End If
        Dim list As ArrayList = New ArrayList()
        Using reader As DbDataReader = QueryReaderStart(strSQL, Nothing)
            Try
                While reader.Read
                    ' Most columns go through ToString, so a DBNull value becomes an empty string.
                    ' The service-name and date columns are passed as the raw reader values.
                    Dim service As Service = New Service(reader.Item(ur.COL_ID_COMPUTER).ToString, reader.Item(ur.COL_SERVICE_NAME), reader.Item(ur.COL_NAME).ToString, reader.Item(ur.KEY_START_MODE).ToString, reader.Item(ur.KEY_state).ToString, reader.Item(ur.KEY_stateId).ToString, reader.Item(ur.COL_DATEPC))
                    list.Add(service)
                End While
            Catch ex As Exception
                ' On error the statement text and the message are logged, and the rows read before
                ' the failure are still returned.
                Logger.Log(Logger.ErrorLevel.LOG_ERR, ur.MSG_ERROR_GET_SERVICE & strSQL & ur.SEP & ex.Message, 0)
            End Try
        End Using
        Return list.ToArray(GetType(Service))
    End Function
    Public Function GetShare(Optional ByVal where = Nothing, Optional ByVal limit = 99999, Optional ByVal Order = "") As Share()
        Dim strSQL As String = ur.SQL_NULL
        If Not Is_MSSQL Then
            strSQL = ur.SQL_SELECT_COMPUTER_SHARE_1
        End If
        If (Is_MSSQL) Then
            ' On MSSQL the starting SELECT depends on whether the upper-cased where text contains
            ' the literal FROM COMPUTER_DEVICE_SHARE. If(where, "") makes a Nothing filter fall to
            ' the second form.
            If If(where, "").ToString.ToUpper().Contains("FROM COMPUTER_DEVICE_SHARE") Then
                strSQL = ur.SQL_SELECT_COMPUTER_SERVICE_3 & limit & ur.SQL_SELECT_COMPUTER_SHARE_2
            Else
                strSQL = ur.SQL_SELECT_COMPUTER_SHARE_3 & limit & ur.SQL_SELECT_COMPUTER_SHARE_4
            End If

        End If
        If where <> Nothing Then

            If CallByName(CallByName(where, ur.WHERE_MEMBER_1, CallType.Get), ur.WHERE_MEMBER_2, CallType.Get) > 0 Then
                strSQL = strSQL & ur.SQL_FIND_B & ManagementDate.GetWhere(CStr(where), ur.SQL_SELECT_COMPUTER_SHARE_6, False)
            End If
        End If

        If Order.ToString().Length > 0 Then
            strSQL = strSQL & ur.SQL_ORDER_BY & Order
        End If

        If (limit > 0 And Not Is_MSSQL) Then
            strSQL = strSQL & ur.SQL_SELECT_COMPUTER_SERVICE_5 & limit
        End If
        Dim list As ArrayList = New ArrayList()
        Using reader As DbDataReader = QueryReaderStart(strSQL, Nothing)
            Try
                While reader.Read
                    ' Each row becomes one Share. Unlike GetOs, no duplicate filtering is done.
                    Dim shareItem As Share = New Share(reader.Item(ur.KEY_Id_SHARE), reader.Item(ur.COL_ID_COMPUTER), reader.Item(ur.COL_NAME).ToString, reader.Item(ur.COL_FOLDER).ToString, reader.Item(ur.COL_DATEPC))
                    list.Add(shareItem)
                End While
            Catch ex As Exception
                Logger.Log(Logger.ErrorLevel.LOG_ERR, ur.MSG_ERROR_GET_SHARE & strSQL & ur.SEP & ex.Message, 0)
            End Try
        End Using
        Return list.ToArray(GetType(Share))
    End Function
End Class
