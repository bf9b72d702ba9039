' Reads startup entries, printers, service and software detections, alerts, syslog hosts, syslog
' lines and syslog configuration rows from the database, and turns each row into a DataType object
' or a string. Each reader builds its SQL by joining shared query constants, chosen by Is_MSSQL,
' with the caller's filter, ordering and row limit. It then runs the SQL through QueryReaderStart
' and copies the rows into a list. The first four methods pass the filter through
' ManagementDate.where_get, while the alert and syslog methods append it unchanged. When a read
' fails, the method logs the failing SQL and returns the rows read so far; GetAlert, GetSyslogHost
' and GetSyslog also show a message box.
Imports System.Data.Common
Imports System.Threading
Imports CommonLibrary.ITAssetTool

Partial Public Class Database

    ''' <summary>
    ''' Returns startup entries. When Is_MSSQL is set, limit goes inside the leading query text, and
    ''' the head is chosen by whether the filter contains "CREATE " in any letter case. Otherwise
    ''' limit is appended at the end, and only when it is above zero. For example, limit 100 without
    ''' Is_MSSQL gives PostgresStartupDate, then the filter and order parts, then SqliteLimit &amp;
    ''' "100".
    ''' </summary>
    Public Function GetStartup(Optional ByVal where As Object = vbNullString, Optional ByVal limit As Object = 99999, Optional ByVal Order As Object = "") As DataType.Startup()

        Dim sql As String = ""
        If Not Is_MSSQL Then
            sql = PostgresStartupDate
        End If

        ' Both Is_MSSQL branches test the same upper-cased filter, so exactly one of them runs;
        ' If(where, "") turns a Nothing filter into an empty string, which takes the second
        ' branch.
        If Is_MSSQL AndAlso If(where, "").ToString.ToUpper.Contains("CREATE ") Then
            sql = PostgresAlterTableandInsertTable & limit & PostgresAlterTableandInsertTableendTable
        End If
        If Is_MSSQL AndAlso Not If(where, "").ToString.ToUpper.Contains("CREATE ") Then
            sql = PostgresAlterTable & limit & PostgresAlterTableaddColumn
        End If

        ' The filter is not appended as given: ManagementDate.where_get, called with
        ' STARTUP_WHERE, produces the text placed after WhereClause. An empty or whitespace-only
        ' filter adds no clause.
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & WhereClause & ManagementDate.where_get(where, STARTUP_WHERE, False)
        End If
        ' Order is appended unchanged after OrderBy, so the caller must pass valid ordering text.
        If Order.ToString.Length > 0 Then
            sql = sql & OrderBy & Order
        End If

        ' A limit of zero or below adds no trailing limit clause; on the Is_MSSQL path the value
        ' has already been embedded in the head.
        If limit > 0 And Not Is_MSSQL Then
            sql = sql & SqliteLimit & limit
        End If
        Dim list As New ArrayList
        ' If the reader comes back as Nothing, the first Read throws inside the Try, so the
        ' failure is logged and an empty array is returned.
        Dim RD As DbDataReader = QueryReaderStart(sql, Nothing)
        Try
            Do While RD.Read

                ' ID, location, command, user and timestamp come from the row; the three empty
                ' strings fill the remaining constructor arguments.
                Dim result As DataType.Startup = New DataType.Startup(RD(HD_Startup.ID), "", "",
                         RD(HD_Startup.LOCATION).ToString(), "", RD(HD_Startup.COMMAND).ToString(),
                         RD(HD_Startup.USER).ToString(), RD(HD_Startup.TIMESTAMP))

                list.Add(result)
            Loop
        Catch ex As Exception
            ' After a read or conversion error the rows collected so far are kept, so callers get
            ' a partial array instead of an exception.
            Logger.Log(Logger.ErrorLevel.LOG_ERR, PostgresSelectexception & sql & PostgresSelect & ex.Message, 0)
        Finally
            ' Finally disposes the reader on both the success path and the failure path.
            If Not RD Is Nothing Then
                RD.Dispose()
            End If
        End Try
        ' ToArray with the element type produces a typed array; an empty list gives a zero-length
        ' array.
        Return CType(list.ToArray(GetType(DataType.Startup)), DataType.Startup())
    End Function
    ''' <summary>
    ''' Builds the query the same way as GetStartup, but with the printer heads and tails (BootDate,
    ''' PrinterDate) and with PRINTER_WHERE for the filter.
    ''' </summary>
    Public Function GetPrinter(Optional ByVal where As Object = vbNullString, Optional ByVal limit As Object = 99999, Optional ByVal Order As Object = "") As DataType.Printer()
        Dim sql As String
        If Not Is_MSSQL Then
            sql = SqlitePrinterDate
        End If
        If Is_MSSQL AndAlso If(where, "").ToString.ToUpper.Contains("CREATE ") Then
            sql = PostgresAlterTableandInsertTable & limit & BootDate
        End If
        If Is_MSSQL AndAlso Not If(where, "").ToString.ToUpper.Contains("CREATE ") Then
            sql = PostgresAlterTable & limit & PrinterDate
        End If
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & WhereClause & ManagementDate.where_get(where, PRINTER_WHERE, False)
        End If
        If Order.ToString.Length > 0 Then
            sql = sql & OrderBy & Order
        End If
        If limit > 0 And Not Is_MSSQL Then
            sql = sql & SqliteLimit & limit
        End If
        Dim list As New ArrayList
        Dim RD As DbDataReader = QueryReaderStart(sql, Nothing)
        Try
            Do While RD.Read

                ' Every printer column except ID and timestamp goes through ToString, so DBNull
                ' values become empty strings.
                Dim result As DataType.Printer = New DataType.Printer(RD(HD_Printer.ID), RD(HD_Printer.DEVICE_ID).ToString(),
                                                     RD(HD_Printer.PRINTER_HOST).ToString(), RD(HD_Printer.PRINTER_URL).ToString(),
                                                     RD(HD_Printer.USER_NAME).ToString(), RD(HD_Printer.PRINTER_NAME).ToString(),
                                                     RD(HD_Printer.PRINTER_DATAFLOW).ToString(), RD(HD_Printer.PRINTER_SERIE).ToString(),
                                                     RD(HD_Printer.PRINTER_EVENT_LOG).ToString(), RD(HD_Printer.PRINTER_CONFIGS).ToString(), RD(HD_Printer.PRINTER_TIMESTAMP))
                list.Add(result)
            Loop
        Catch ex As Exception
            Logger.Log(Logger.ErrorLevel.LOG_ERR, PostgresSelectPrinterexception & sql & PostgresSelect & ex.Message, 0)
        Finally
            If Not RD Is Nothing Then
                RD.Dispose()
            End If
        End Try
        Return CType(list.ToArray(GetType(DataType.Printer)), DataType.Printer())
    End Function
    ''' <summary>
    ''' The query always gets a fixed tail after the filter (PostgresOutputInserted or
    ''' SqliteservicedetectionAND). Limit only matters when Is_MSSQL is not set, because the
    ''' Is_MSSQL head does not take it.
    ''' </summary>
    Public Function GetServiceDetection(Optional ByVal where As Object = vbNullString, Optional ByVal limit As Object = 99999) As DataType.Service()

        Dim sql As String = ""
        If Not Is_MSSQL Then
            sql = SqliteSelect
        End If
        If Is_MSSQL Then
            sql = PostgresAlterTableaddColumnlimit
        End If
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & WhereClause & ManagementDate.where_get(where, AND_WHERE, False)
        End If
        ' The tail is added after the filter clause, so the filter text sits between the head and
        ' the tail.
        If Is_MSSQL Then
            sql = sql & PostgresOutputInserted
        End If
        If Not Is_MSSQL Then
            sql = sql & SqliteservicedetectionAND
        End If
        If limit > 0 And Not Is_MSSQL Then
            sql = sql & SqliteLimit & limit
        End If
        Dim list As New ArrayList
        Dim RD As DbDataReader = QueryReaderStart(sql, Nothing)
        Try
            Do While RD.Read
                ' The row's ID is not read. Each Service gets 1 as its first and last argument and
                ' RENAME_TUPDATE_SERVICES as its sixth. Only name, command, location and timestamp
                ' come from the row, and the command is passed as the raw column value.
                Dim result As DataType.Service = New DataType.Service(1, RD(HD_Service.SERVICE_NAME).ToString(),
                                                     RD(HD_Service.COMMAND), RD(HD_Service.LOCATION).ToString(),
                                                     RD(HD_Service.TIMESTAMP).ToString(), RENAME_TUPDATE_SERVICES,
                                                     1)

                list.Add(result)
            Loop
        Catch ex As Exception
            Logger.Log(Logger.ErrorLevel.LOG_ERR, SqliteSelectexception & sql & PostgresSelect & ex.Message, 0)
        Finally
            If Not RD Is Nothing Then
                RD.Dispose()
            End If
        End Try
        Return CType(list.ToArray(GetType(DataType.Service)), DataType.Service())
    End Function
    ''' <summary>
    ''' Returns only the software-name column of each row, as strings in reader order, building the
    ''' query the same way as GetServiceDetection but with SOFTWARE_WHERE and the software heads and
    ''' tails.
    ''' </summary>
    Public Function GetSoftwareDetection(Optional ByVal where As Object = vbNullString, Optional ByVal limit As Object = 99999) As String()

        Dim sql As String = ""
        If Not Is_MSSQL Then
            sql = SqliteSoftwareDate
        End If
        If Is_MSSQL Then
            sql = PostgresSoftware
        End If
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & WhereClause & ManagementDate.where_get(where, SOFTWARE_WHERE, False)
        End If
        If Is_MSSQL Then
            sql = sql & PostgresSoftwareEnd
        End If
        If Not Is_MSSQL Then
            sql = sql & SqliteSoftwareEnd
        End If
        If limit > 0 And Not Is_MSSQL Then
            sql = sql & SqliteLimit & limit
        End If
        Dim list As New ArrayList
        Dim result As String
        Dim RD As DbDataReader = QueryReaderStart(sql, Nothing)
        Try
            Do While RD.Read
                result = RD(HD_DataSoftwares.SOFTWARES_NAME).ToString()
                list.Add(result)
            Loop
        Catch ex As Exception
            Logger.Log(Logger.ErrorLevel.LOG_ERR, SqliteSoftwaresexception & sql & PostgresSelect & ex.Message, 0)
        Finally
            If Not RD Is Nothing Then
                RD.Dispose()
            End If
        End Try
        Return CType(list.ToArray(GetType(String)), String())
    End Function

    ''' <summary>
    ''' Returns alerts from SqliteAlerts whatever Is_MSSQL is. The filter is appended after
    ''' WhereClause without where_get, so it must be complete condition text.
    ''' </summary>
    Public Function GetAlert(Optional ByVal where As Object = Nothing) As List(Of DataType.Alert)
        Dim sql As String = SqliteAlerts
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & WhereClause & where
        End If

        Dim alerts As List(Of DataType.Alert) = New List(Of DataType.Alert)

        ' Using disposes the reader even when the Try swallows an error. An error ends the loop,
        ' shows a message box and is logged, and the alerts read before it are returned.
        Using RD As DbDataReader = QueryReaderStart(sql, Nothing)
            Try
                Do While RD.Read
                    ' Only message and history go through ToString; the other fields reach the
                    ' constructor as raw column values, DBNull included.
                    Dim result As DataType.Alert = New DataType.Alert(RD(HD_Alert.ALERT_ID), RD(HD_Alert.SERVICE_NAME), RD(HD_Alert.ELEMNT_NAME), RD(HD_Alert.SEVERITE), RD(HD_Alert.MODULE_ALERT), RD(HD_Alert.CAPTION), RD(HD_Alert.TIMESTAMP), RD(HD_Alert.MESSAGE).ToString(), RD(HD_Alert.HISTORIQUE).ToString())
                    alerts.Add(result)
                Loop
            Catch ex As Exception
                MsgBox("Can open table ALERTE")
                Logger.Log(Logger.ErrorLevel.LOG_ERR, SqliteAlertsException & sql & PostgresSelect & ex.Message, 0)
            End Try
        End Using

        Return alerts
    End Function

    ''' <summary>
    ''' Returns one host string per row of SqliteSyslogHost, filtered by the where text as given.
    ''' </summary>
    Public Function GetSyslogHost(Optional ByVal where As Object = Nothing) As List(Of String)
        Dim sql As String = SqliteSyslogHost
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & WhereClause & where
        End If

        Dim hosts As List(Of String) = New List(Of String)

        Using RD As DbDataReader = QueryReaderStart(sql, Nothing)
            Try
                Do While RD.Read
                    ' The raw column value is added to a List(Of String) through implicit
                    ' conversion; a value that cannot convert, such as DBNull, ends the loop
                    ' through the Catch.
                    hosts.Add(RD(HD_SYSLOG.HOST))
                Loop
            Catch ex As Exception
                MsgBox("Can open table SYSLOG")
                Logger.Log(Logger.ErrorLevel.LOG_ERR, SqliteHOSTByHOSTException & sql & PostgresSelect & ex.Message, 0)
            End Try
        End Using

        Return hosts
    End Function

    ''' <summary>
    ''' Builds the syslog query from SqliteSyslog, the raw filter, an optional row cap and a sort
    ''' direction. When order equals DESC it is appended after SqliteOrderBydesc; any other
    ''' non-empty value is appended after SqliteOrderByasc.
    ''' </summary>
    Public Function GetSyslog(Optional ByVal where As Object = Nothing, Optional ByVal top As Object = 0, Optional ByVal order As Object = "DESC") As List(Of DataType.Syslog)
        Dim sql As String = SqliteSyslog
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & WhereClause & where
        End If
        ' A positive top works by replacing the SqliteOrderBy text inside the query with SqlTop,
        ' the number and SyslogTopOrderBy; for top = 50 the inserted piece is SqlTop & "50" &
        ' SyslogTopOrderBy. Replace runs over the whole string built so far, filter included. If
        ' the query holds no SqliteOrderBy text, top has no effect, and zero or Nothing skip this
        ' step.
        If top <> Nothing AndAlso (top.ToString.Trim.Length > 0 And top > 0) Then
            sql = sql.Replace(SqliteOrderBy, SqlTop & top & SyslogTopOrderBy)
        End If
        If order <> Nothing And order = DESC Then
            If order.Trim.Length > 0 Then
                sql = sql & SqliteOrderBydesc & order
            End If
        ElseIf order.Trim.Length > 0 Then
            sql = sql & SqliteOrderByasc & order
        End If

        Dim syslogs As List(Of DataType.Syslog) = New List(Of DataType.Syslog)

        Using RD As DbDataReader = QueryReaderStart(sql, Nothing)
            Try
                Do While RD.Read
                    Dim result As DataType.Syslog = New DataType.Syslog(RD(HD_SYSLOG.HOST), RD(HD_SYSLOG.SEVERITY), RD(HD_SYSLOG.FACILITY), RD(HD_SYSLOG.MESSAGE).ToString(), RD(HD_SYSLOG.IDENTIFIER), RD(HD_SYSLOG.DATE))
                    syslogs.Add(result)
                Loop
            Catch ex As Exception
                ' On a read failure the method waits two seconds, clears the partial list and
                ' calls Read again on the same reader; it does not rerun the query.
                Try
                    Thread.Sleep(2000)
                    syslogs.Clear()
                    Do While RD.Read
                        Dim result As DataType.Syslog = New DataType.Syslog(RD(HD_SYSLOG.HOST), RD(HD_SYSLOG.SEVERITY), RD(HD_SYSLOG.FACILITY), RD(HD_SYSLOG.MESSAGE).ToString(), RD(HD_SYSLOG.IDENTIFIER), RD(HD_SYSLOG.DATE))
                        syslogs.Add(result)
                    Loop
                Catch ex1 As Exception
                    ' If the second pass also fails, a message box is shown and the log records
                    ' the first exception's message. Rows read in the second pass before that
                    ' failure are returned.
                    MsgBox("Can open table SYSLOG")
                    Logger.Log(Logger.ErrorLevel.LOG_ERR, SqliteSyslogException & sql & PostgresSelect & ex.Message, 0)
                End Try

            End Try
        End Using

        Return syslogs
    End Function

    ''' <summary>
    ''' Handles the filter and top the same way as GetSyslog but with SyslogConfigTopOrderBy,
    ''' appends no sort clause and shows no message box on failure.
    ''' </summary>
    Public Function GetSyslogConfig(Optional ByVal where As Object = Nothing, Optional ByVal top As Object = 0) As List(Of DataType.SyslogConfig)
        Dim sql As String = SqliteSyslogConfig
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & WhereClause & where
        End If
        If top <> Nothing AndAlso (top.ToString.Trim.Length > 0 And top > 0) Then
            sql = sql.Replace(SqliteOrderBy, SqlTop & top & SyslogConfigTopOrderBy)
        End If
        Dim syslogconfigs As List(Of DataType.SyslogConfig) = New List(Of DataType.SyslogConfig)

        Using RD As DbDataReader = QueryReaderStart(sql, Nothing)
            Try
                Do While RD.Read
                    ' ID, regex, default severity and status are passed raw; the remaining four
                    ' columns are converted to strings.
                    Dim result As DataType.SyslogConfig = New DataType.SyslogConfig(RD(HD_SYSLOGCONFIGLINE.ID), RD(HD_SYSLOGCONFIGLINE.REGEX), RD(HD_SYSLOGCONFIGLINE.DEFAULT_severity), RD(HD_SYSLOGCONFIGLINE.STATUS), RD(HD_SYSLOGCONFIGLINE.COLUMNHEADERS).ToString(), RD(HD_SYSLOGCONFIGLINE.TIMESTAMP).ToString(), RD(HD_SYSLOGCONFIGLINE.INFOS).ToString(), RD(HD_SYSLOGCONFIGLINE.MATCHGROUP).ToString())
                    syslogconfigs.Add(result)
                Loop
            Catch ex As Exception
                Logger.Log(Logger.ErrorLevel.LOG_ERR, SqliteSyslogConfigException & sql & PostgresSelect & ex.Message, 0)
            End Try
        End Using

        Return syslogconfigs
    End Function

End Class
