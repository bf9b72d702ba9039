' Reads chart series plus disk, SNMP, MIB, display, processor and per-computer name lists from the
' database. Each method builds literal SQL against a named table and adds the caller's where text
' after WHERE, either as given or through ManagementDate.vk for processors and displays. It then
' opens a reader with QueryReaderStart and maps columns by name into ITAssetTool.DataType objects,
' dates, counts or strings. The two chart methods switch the date expression on Is_MSSQL and parse
' date text with Parameters.BDD.Format. Error handling differs by method: some let exceptions
' reach the caller, others swallow, log or show a message box and keep the rows read before the
' failure.
Imports System.Data.SqlClient
Imports System.Data.Common

Partial Public Class Database
    ''' <summary>
    ''' Returns row counts per date for the machine table, keyed by date. The same date expression
    ''' is used in the select list, GROUP BY and ORDER BY, so each grouped value appears once and
    ''' rows come back in ascending order of that expression.
    ''' </summary>
    Public Function GetDataChart(type As String) As Dictionary(Of DateTime, Integer)
        Dim sql As String = ""
        Dim where As String = ""
        Dim group As String = ""
        Dim field As String = ""
        Dim select_First As String = "SELECT "
        ' The column is wrapped in datetime(...) when Is_MSSQL is false and in convert(DATE, ...)
        ' when it is true; the wrapped expression is what rows are grouped and sorted by.
        If Is_MSSQL = False Then
            where = " datetime(" + Parameters.Oid.Machine.Accueil_date + ") "
        Else
            where = " convert(DATE, " + Parameters.Oid.Machine.Accueil_date + ")"
        End If
        If type.Contains(Parameters.Oid.Machine.PROCESS) = False Then
            select_First = ""
        End If
        ' A type containing the PROCESS column name is split at commas. The second part becomes
        ' the filter value, and the first part is added to the select list AS PROCESS_NAME.
        If type.Contains(Parameters.Oid.Machine.PROCESS) Then
            Dim str() As String = type.Split(",")
            type = str(1)
            field = "," & str(0) & " AS PROCESS_NAME"
        End If
        ' Any non-empty type filters rows on the PROCESS column with single quotes doubled, so
        ' it's is sent as 'it''s'.
        If type <> Nothing AndAlso type.Trim.Length > 0 Then
            group = " where " & Parameters.Oid.Machine.PROCESS & "='" & Replace(type, "'", "''") & "'"
        End If
        sql = "SELECT count(*) as nb," & where & " as " & Parameters.Oid.Machine.Accueil_date & field & " FROM " & Parameters.Oid.Machine.TABLE & " " & group & " group by " & where & " order by " & where
        Dim listOfResult As New Dictionary(Of DateTime, Integer)
        ' The reader is disposed by Using whether the loop ends normally, through Exit While or
        ' through the outer Catch.
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            Try

                While reader.Read()
                    Try
                        ' The date column is read as text and parsed with Parameters.BDD.Format in
                        ' the invariant culture, so the stored text must match that format
                        ' exactly.
                        Dim date_str As String = reader.Item(Parameters.Oid.Machine.Accueil_date)
                        Dim nb As String = reader.Item("nb")
                        Dim dateRep As Date = DateTime.ParseExact(date_str, Parameters.BDD.Format, System.Globalization.CultureInfo.InvariantCulture)
                        ' Dictionary.Add throws on a repeated date. That, a parse failure or a
                        ' non-numeric count ends the loop through Exit While and keeps the points
                        ' already added, with no message or log.
                        listOfResult.Add(dateRep, nb)
                    Catch ex As Exception
                        Exit While
                    End Try
                End While
            Catch ex As Exception
                ' Errors outside the per-row handler, such as a failed Read, show a message box
                ' and return the points gathered so far.
                MsgBox("Error get process chart.")
            End Try
        End Using

        Return listOfResult
    End Function

    ''' <summary>
    ''' Returns per-date counts for one process value as a List(Of Object()) typed as Object. Each
    ''' entry is a three-slot array with the date in slot 0, the count in slot 1 and slot 2 left
    ''' Nothing.
    ''' </summary>
    Public Function GetDataChart_Process(Process As String)
        ' Quotes in the process value are doubled before it is embedded in the filter.
        Dim group As String = " where " & Parameters.Oid.Machine.PROCESS & "='" & Replace(Process, "'", "''") & "'"
        Dim sql As String
        If Is_MSSQL = True Then
            Dim where As String = " convert(DATE, " + Parameters.Oid.Machine.Accueil_date + ")"
            sql = "SELECT count(*) AS nb," + where + " AS " + Parameters.Oid.Machine.Accueil_date + " FROM " + Parameters.Oid.Machine.TABLE + " " + group + " GROUP BY " + where + " ORDER BY " + where
        Else
            sql = "SELECT count(*) AS CountProcess," + Parameters.Oid.Machine.Accueil_date + ",Process FROM machine GROUP BY Processus,Date ORDER BY Date"
            ' This branch also selects the PROCESS column, but the reading loop uses only the date
            ' and nb columns.
            sql = "SELECT count(*) as nb,datetime(" + Parameters.Oid.Machine.Accueil_date + ") as " + Parameters.Oid.Machine.Accueil_date + "," & Parameters.Oid.Machine.PROCESS & " FROM " & Parameters.Oid.Machine.TABLE & group & " group by datetime(" + Parameters.Oid.Machine.Accueil_date + ") order by datetime(" + Parameters.Oid.Machine.Accueil_date + ")"
        End If

        Dim listOfResult As New List(Of Object())
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            Try

                While reader.Read()
                    Dim r = New Object(2) {}
                    ' With Is_MSSQL the date is stored as returned by the reader; otherwise its
                    ' text is parsed with Parameters.BDD.Format in the invariant culture.
                    If Is_MSSQL Then
                        r(0) = reader.Item(Parameters.Oid.Machine.Accueil_date)
                    Else
                        Dim date_str As String = reader.Item(Parameters.Oid.Machine.Accueil_date)
                        Dim dateRep As Date = DateTime.ParseExact(date_str, Parameters.BDD.Format, System.Globalization.CultureInfo.InvariantCulture)
                        r(0) = dateRep
                    End If
                    Dim countValue As Object = reader.Item("nb")
                    r(1) = countValue
                    listOfResult.Add(r)
                End While
            Catch ex As Exception
                ' Any read or parse error stops the loop at that row, shows a message box and
                ' returns the entries gathered before it.
                MsgBox("Error get process chart.")
            End Try
        End Using

        Return listOfResult
    End Function

    ''' <summary>
    ''' Returns Disk rows, with the where text appended after WHERE as given. There is no Try, so
    ''' query or conversion errors reach the caller, though Using still disposes the reader.
    ''' </summary>
    Public Function GetDisk(Optional where As Object = Nothing) As ITAssetTool.DataType.Disk()
        Dim sql As String = "SELECT * FROM Disk"
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & " WHERE " & where
        End If
        Dim list As New ArrayList
        Dim disk As ITAssetTool.DataType.Disk
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            While reader.Read()
                ' Only Label is trimmed; size, free space and date are passed as read.
                disk = New ITAssetTool.DataType.Disk(reader.Item("Id_Computer"), Trim(reader.Item("Label")), reader.Item("Size"), reader.Item("Free"), reader.Item("DatePc"))
                list.Add(disk)
            End While
        End Using
        Return CType(list.ToArray(GetType(ITAssetTool.DataType.Disk)), ITAssetTool.DataType.Disk())
    End Function

    ''' <summary>
    ''' Returns PhysicalDisk rows, turning MediaType into a disk-type label before building each
    ''' object; errors reach the caller.
    ''' </summary>
    Public Function GetPhysicalDisk(Optional where As Object = Nothing) As ITAssetTool.DataType.PhysicalDisk()
        Dim sql As String = "SELECT * FROM PhysicalDisk"
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & " WHERE " & where
        End If
        Dim list As New ArrayList
        Dim disk As ITAssetTool.DataType.PhysicalDisk
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            While reader.Read()
                Dim mediaType As String = reader.Item("MediaType").ToString()
                Dim diskType As String = ""
                ' Numeric MediaType 3, 4 and 5 map to HDD, SSD and SCM, and any other number maps
                ' to an empty label. Text values map to SSD only when they contain SSD in any
                ' letter case. For example, "4" gives SSD, "ssd drive" gives SSD and "0" gives an
                ' empty string.
                If IsNumeric(mediaType) Then
                    If mediaType = 3 Then
                        diskType = "HDD"
                    End If
                    If mediaType = 4 Then
                        diskType = "SSD"
                    End If
                    If mediaType = 5 Then
                        diskType = "SCM"
                    End If
                ElseIf reader.Item("MediaType").ToString().ToUpper().Contains("SSD") Then
                    diskType = "SSD"
                End If
                disk = New ITAssetTool.DataType.PhysicalDisk(reader.Item("Id_Computer"), Trim(reader.Item("DeviceId")), reader.Item("FriendlyName"), diskType, reader.Item("SerialNumber"), reader.Item("FirmwareVersion"), reader.Item("Size"), reader.Item("DatePc"))
                list.Add(disk)
            End While
        End Using
        Return CType(list.ToArray(GetType(ITAssetTool.DataType.PhysicalDisk)), ITAssetTool.DataType.PhysicalDisk())
    End Function

    ''' <summary>
    ''' Returns SNMP device rows from Smnp_Oid, with the where text appended as given. Name is
    ''' trimmed, the other eleven columns are passed as read, and errors reach the caller.
    ''' </summary>
    Public Function GetSMNP(Optional where As Object = Nothing) As ITAssetTool.DataType.SNMP()
        Dim sql As String = "SELECT * FROM Smnp_Oid"
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & " WHERE " & where
        End If
        If Not sql.ToUpper().Contains("") Then
            sql &= ""
        End If
        Dim list As New ArrayList
        Dim snmp As ITAssetTool.DataType.SNMP
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            While reader.Read()
                snmp = New ITAssetTool.DataType.SNMP(reader.Item("Id_device"), Trim(reader.Item("Name")), reader.Item("OID"), reader.Item("OIDDescription"), reader.Item("Description"), reader.Item("UpTime"), reader.Item("Contact"), reader.Item("Location"), reader.Item("Type"), reader.Item("Ico"), reader.Item("IP"), reader.Item("Date"))
                list.Add(snmp)
            End While
        End Using
        Return CType(list.ToArray(GetType(ITAssetTool.DataType.SNMP)), ITAssetTool.DataType.SNMP())
    End Function

    ''' <summary>
    ''' Returns MIB rows as a List rather than an array; Type is trimmed and errors reach the
    ''' caller.
    ''' </summary>
    Public Function GetMIB(Optional where As Object = Nothing) As List(Of ITAssetTool.DataType.MIB)
        Dim sql As String = "SELECT * FROM MIB"
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & " WHERE " & where
        End If
        Dim list As New List(Of ITAssetTool.DataType.MIB)
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            While reader.Read()
                Dim mib As New ITAssetTool.DataType.MIB(reader.Item("Vendor"), Trim(reader.Item("Type")), reader.Item("OldOID"), reader.Item("NewOID"), reader.Item("Modificator"), reader.Item("Options"), reader.Item("Date_Insert"))
                list.Add(mib)
            End While
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Returns stored OID values from Smnp_OidValue, with the where text appended as given.
    ''' </summary>
    Public Function GetOID(Optional where As Object = Nothing) As ITAssetTool.DataType.OID()
        Dim sql As String = "SELECT * FROM Smnp_OidValue"
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & " WHERE " & where
        End If
        Dim list As New ArrayList
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            While reader.Read()
                ' Only the OID text is trimmed; IP, value and date are passed as read.
                Dim oid As New ITAssetTool.DataType.OID(reader.Item("IP"), Trim(reader.Item("OID")), reader.Item("Value"), reader.Item("Date"))
                list.Add(oid)
            End While
        End Using
        Return CType(list.ToArray(GetType(ITAssetTool.DataType.OID)), ITAssetTool.DataType.OID())
    End Function

    ''' <summary>
    ''' Reads the same Display table as GetDisplay, but passes empty strings for manufacturer and
    ''' size, trims only the serial number, appends the where text as given and lets errors reach
    ''' the caller.
    ''' </summary>
    Public Function GetDisplayList(Optional where As Object = Nothing) As ITAssetTool.DataType.Display()
        Dim sql As String = "SELECT * FROM Display"
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & " WHERE " & where
        End If
        Dim list As New ArrayList
        Dim display As ITAssetTool.DataType.Display
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            While reader.Read()
                display = New ITAssetTool.DataType.Display(reader.Item("Id_Computer"), Trim(reader.Item("SerialNumber")), reader.Item("Resolution"), reader.Item("Name"), "", "", reader.Item("Date_Insert"))
                list.Add(display)
            End While
        End Using
        Return CType(list.ToArray(GetType(ITAssetTool.DataType.Display)), ITAssetTool.DataType.Display())
    End Function

    ''' <summary>
    ''' Returns the COUNT(*) of Processor rows matching the where text, which is appended as given.
    ''' </summary>
    Public Function GetCountCPU(Optional where As Object = Nothing) As Integer
        Dim sql As String = "SELECT COUNT(*) AS Total FROM Processor"
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & " WHERE " & where
        End If
        sql &= ""
        Dim count As Integer = 0
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            While reader.Read()
                ' The loop keeps the last row's Total, and the count stays 0 if no row is read.
                count = CInt(reader.Item("Total"))
            End While
        End Using
        Return count
    End Function

    ''' <summary>
    ''' Unlike the raw-filter methods, this one passes the where text through ManagementDate.vk
    ''' before appending it. Any error ends reading silently and returns the processors read so far,
    ''' with nothing logged.
    ''' </summary>
    Public Function GetProcessor(Optional where As Object = Nothing) As ITAssetTool.DataType.Processor()
        Dim sql As String = "SELECT * FROM Processor"
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & " WHERE " & ManagementDate.vk(CStr(where), "", False)
        End If
        Dim list As New ArrayList
        Dim processor As ITAssetTool.DataType.Processor
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            Try
                While reader.Read()
                    ' Trim converts each value to a string first, so a DBNull column raises an
                    ' error here and stops the loop.
                    processor = New ITAssetTool.DataType.Processor(Trim(reader.Item("DeviceID")), Trim(reader.Item("Name")), Trim(reader.Item("Availability")), Trim(reader.Item("Architecture")), Trim(reader.Item("CpuStatus")), Trim(reader.Item("CurrentClockSpeed")), Trim(reader.Item("MaxClockSpeed")), Trim(reader.Item("L2CacheSize")), Trim(reader.Item("DatePc")))
                    list.Add(processor)
                End While
            Catch ex As Exception
            End Try
        End Using
        Return CType(list.ToArray(GetType(ITAssetTool.DataType.Processor)), ITAssetTool.DataType.Processor())
    End Function

    ''' <summary>
    ''' Reads all seven display fields, trimmed, and passes the where text through
    ''' ManagementDate.vk; errors are swallowed and the displays read so far are returned.
    ''' </summary>
    Public Function GetDisplay(Optional where As Object = Nothing) As ITAssetTool.DataType.Display()
        Dim sql As String = "SELECT * FROM Display"
        If where <> Nothing AndAlso where.Trim.Length > 0 Then
            sql = sql & " WHERE " & ManagementDate.vk(CStr(where), "", False)
        End If
        Dim list As New ArrayList
        Dim display As ITAssetTool.DataType.Display
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            Try
                While reader.Read()
                    display = New ITAssetTool.DataType.Display(Trim(reader.Item("Id_Computer")), Trim(reader.Item("SerialNumber")), Trim(reader.Item("Resolution")), Trim(reader.Item("Name")), Trim(reader.Item("Manufacturer")), Trim(reader.Item("Size")), Trim(reader.Item("Date_Insert")))
                    list.Add(display)
                End While
            Catch ex As Exception
            End Try
        End Using
        Return CType(list.ToArray(GetType(ITAssetTool.DataType.Display)), ITAssetTool.DataType.Display())
    End Function

    ''' <summary>
    ''' Returns only the given computer's displays whose Date_Insert equals that computer's latest
    ''' Date_Insert, found by the correlated subquery on d.Id_Computer. Several displays inserted at
    ''' that same latest time all come back. The integer is embedded in quotes, so id 12 gives
    ''' Id_Computer = '12'.
    ''' </summary>
    Public Function GetLastDisplay(id_computer As Integer) As ITAssetTool.DataType.Display()
        Dim sql As String = "SELECT * FROM Display d WHERE Date_Insert = (SELECT MAX(Date_Insert) FROM Display WHERE Id_Computer = d.Id_Computer) AND Id_Computer = '" & id_computer & "'"
        Dim list As New ArrayList
        Dim display As ITAssetTool.DataType.Display
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            Try
                While reader.Read()
                    display = New ITAssetTool.DataType.Display(Trim(reader.Item("Id_Computer")), Trim(reader.Item("SerialNumber")), Trim(reader.Item("Resolution")), Trim(reader.Item("Name")), Trim(reader.Item("Manufacturer")), Trim(reader.Item("Size")), Trim(reader.Item("Date_Insert")))
                    list.Add(display)
                End While
            Catch ex As Exception
            End Try
        End Using
        Return CType(list.ToArray(GetType(ITAssetTool.DataType.Display)), ITAssetTool.DataType.Display())
    End Function

    ''' <summary>
    ''' Returns, typed as Object, a List(Of String) of distinct names of computers that have at
    ''' least one Process row, in the order the query sorts them.
    ''' </summary>
    Public Function GetComputerProcess() As Object
        Dim sql As String = "SELECT DISTINCT c.ComputerName AS Name FROM Process x INNER JOIN Computer c ON c.Id = x.Id_Computer ORDER BY c.ComputerName"
        Dim list As New List(Of String)
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            While reader.Read()
                Try
                    ' Empty names are skipped and the rest are trimmed; a failing row is logged
                    ' and skipped, and reading continues.
                    If reader.Item("Name").ToString().Length > 0 Then
                        list.Add(Trim(reader.Item("Name").ToString()))
                    End If
                Catch ex As Exception
                    Logger.Log(Logger.ErrorLevel.LOG_ERR, "" & sql & "" & ex.Message, 0)
                End Try
            End While
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Works like GetComputerProcess, but for computers with rows in COMPUTER_DEVICE_PRINTER.
    ''' </summary>
    Public Function GetComputerPrinter() As Object
        Dim sql As String = "SELECT DISTINCT c.ComputerName AS Name FROM COMPUTER_DEVICE_PRINTER x INNER JOIN Computer c ON c.Id = x.Id_Computer ORDER BY c.ComputerName"
        Dim list As New List(Of String)
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            ' A Nothing reader yields an empty list here instead of an error.
            If reader IsNot Nothing Then
                While reader.Read()
                    Try
                        If reader.Item("Name").ToString().Length > 0 Then
                            list.Add(Trim(reader.Item("Name").ToString()))
                        End If
                    Catch ex As Exception
                        Logger.Log(Logger.ErrorLevel.LOG_ERR, "" & sql & "" & ex.Message, 0)
                    End Try
                End While
            End If
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Returns names of computers with rows in COMPUTER_DEVICE_SHARE; unlike the two methods above,
    ''' it does not trim the names.
    ''' </summary>
    Public Function GetComputerShare() As Object
        Dim sql As String = "SELECT DISTINCT c.ComputerName AS Name FROM COMPUTER_DEVICE_SHARE x INNER JOIN Computer c ON c.Id = x.Id_Computer ORDER BY c.ComputerName"
        Dim list As New List(Of String)
        Using reader As DbDataReader = QueryReaderStart(sql, Nothing)
            While reader.Read()
                Try
                    If reader.Item("Name").ToString().Length > 0 Then
                        list.Add(reader.Item("Name").ToString())
                    End If
                Catch ex As Exception
                    Logger.Log(Logger.ErrorLevel.LOG_ERR, "" & sql & "" & ex.Message, 0)
                End Try
            End While
        End Using
        ' The list is sorted again with the .NET default string comparison, so the final order
        ' follows that comparison rather than the database collation used by ORDER BY.
        list.Sort()
        Return list
    End Function
End Class
