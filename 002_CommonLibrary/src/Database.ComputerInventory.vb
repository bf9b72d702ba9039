' Stores computer inventory data. This covers connected-session rows, credential audit removals,
' the main computer row with its antivirus, BIOS and warranty state, and the not-approved software
' counter. It also covers child rows for video adapters, network adapters, displays and SNMP OID
' mappings. Inserts go through AddParameters and a parameterized Query, while updates and deletes
' concatenate values passed through Escape. Each writer treats a Nothing result from Query as
' failure and returns False, and AlreadyExist decides between insert and update for connected and
' computer rows.
Imports System.Data.Common

Imports CommonLibrary.Shared
Imports CommonLibrary.ITAssetTool.DataType

Partial Public Class Database


    ''' <summary>
    ''' Closes the shared connection and resets its connection string, using MSSQL_parameters only
    ''' when Is_MSSQL is set. It then reopens the connection and deletes the connected entry for
    ''' ComputerName. Any exception is swallowed and leaves Return_ as Nothing, so a failure shows
    ''' only as False.
    ''' </summary>
    Public Function RemoveConnected(ComputerName) As Boolean
        Dim Return_ As Object = Nothing
        Try
            Dim Conn = Me.GetConnessione
            If Conn.State = ConnectionState.Open Then Conn.Close()
            If Me.Is_MSSQL = False Then
                Conn.ConnectionString = Me.GetConnectionString(Nothing, Nothing, False)
            Else
                Conn.ConnectionString = Me.GetConnectionString(Nothing, Me.MSSQL_parameters, True)
            End If
            Conn.Open()

            Return_ = Me.Query(ITAssetTool.Language.sql_inventoryconnected_remove & Me.Escape(ComputerName) & Language.aT)
        Catch ex As Exception
        End Try
        If Return_ Is Nothing Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Follows the same close, reset and reopen sequence as RemoveConnected, but only the MSSQL
    ''' connection-string call is guarded. Errors from Open or from Query reach the caller.
    ''' </summary>
    Public Function RemoveCredentialAudit(UserName) As Boolean
        Dim Return_ As Object = Nothing
        Dim Conn = Me.GetConnessione
        If Conn.State = ConnectionState.Open Then Conn.Close()
        If Me.Is_MSSQL = False Then
            Conn.ConnectionString = Me.GetConnectionString(Nothing, Nothing, False)
        Else
            Try
                Conn.ConnectionString = Me.GetConnectionString(Nothing, Me.MSSQL_parameters, True)
            Catch ex As Exception
            End Try
        End If

        Conn.Open()

        Return_ = Me.Query(ITAssetTool.Language.sql_inventorycredentialaudit_remove & Me.Escape(UserName) & Language.sql_inventorycredentialaudit_removecom)
        If Return_ Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Runs the purge only when the first or the second process name matches exactly one running
    ''' process. Otherwise the function ends without an explicit Return, which yields the Boolean
    ''' default False.
    ''' </summary>
    Public Function PurgeConnected() As Boolean
        Dim reader As DbDataReader
        Dim process1() As Process = Process.GetProcessesByName(Language.sql_inventoryconnected)
        Dim process2() As Process = Process.GetProcessesByName(Language.ITAssetToolVirtualizationResource)
        If process1.Length = 1 OrElse process2.Length = 1 Then

            reader = Me.QueryReaderStart(Language.sql_inventoryconnected_purge, Nothing)
            Logger.Log(Logger.ErrorLevel.LOG_INFO, Language.sql_inventoryconnected_purgelog, 0)
            If reader Is Nothing Then Return False
            Return True
        End If
    End Function
    ''' <summary>
    ''' Connected is late-bound and must expose Name and domain. An AlreadyExist count of 0 or less
    ''' inserts a new row with DatePC as the insert date. A higher count only updates the
    ''' last-access value, with DatePC concatenated directly and the name escaped; both paths log
    ''' the name.
    ''' </summary>
    Public Function AddConnected(Connected, DatePC) As Boolean
        Dim Return_ As Object = Nothing
        Dim table As TableList
        table = TableList.Connected
        If CInt(Me.AlreadyExist(table, Language.sql_inventoryconnected_alreadyexist, New Dictionary(Of String, Object) From {
                {Language.computername_alreadyexist, Connected.Name}
        }, Nothing)) <= 0 Then
            Dim param As New List(Of DbParameter)
            Me.AddParameters(param, New Dictionary(Of String, Object) From {
                {Language.COMPUTERNAME.NAME, Connected.Name},
                {Language.Domain.Name, Connected.domain},
                {Language.date_insert.NAME, DatePC}
            })
            Return_ = Me.Query(Language.sql_inventoryconnected_insert, param.ToArray)
        Else
            'UPDATE
            Return_ = Me.Query(Language.sql_inventoryconnected_update_setlastaccess & DatePC & Language.sql_inventoryconnected_update_where & Me.Escape(Connected.Name) & Language.aT)
        End If
        Logger.Log(Logger.ErrorLevel.LOG_INFO, Language.sql_inventoryconnected_insertupdatecom & Connected.Name, 0)
        If Return_ Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Inserts or updates the computer row, matched by serial, or by name when the serial is empty.
    ''' New rows get parameters built from trimmed raw values. Existing rows get a concatenated
    ''' update that also recomputes the warranty Conditions from the purchase date. Returns False
    ''' when Query returns Nothing, or when the existence count is above 999999, because then
    ''' neither branch writes.
    ''' </summary>
    Public Function AddComputer(computer As Computer, AntivirusRecived As List(Of Antivirus), DatePC As Integer, User As IATUser) As Object

        ' These escaped copies feed only the concatenated update; the insert uses the raw trimmed
        ' properties instead.
        Dim ComputerName As String = Me.Escape(computer.ComputerName)
        Dim Manufacturer As String = Me.Escape(computer.Manufacturer)
        Dim Model As String = Me.Escape(computer.Model)
        Dim SystemType As String = Me.Escape(computer.SystemType)
        Dim PhisycalMemory As String = Me.Escape(computer.PhisycalMemory)
        Dim UpTime As TimeSpan = computer.UpTime

        Dim Notebook As String = Trim(computer.Notebook)
        Dim MonitorSize As String = Trim(computer.MonitorSize)
        ' Trim returns a string that is converted implicitly to Integer, so a non-numeric
        ' PurchaseDate raises a conversion error here.
        Dim PurchaseDate As Integer = Trim(computer.PurchaseDate)
        Dim Serial As String = Trim(computer.Serial)
        Dim wf As String = Trim(computer.WinFirewall)
        Dim av As String = Language.Null
        Dim avup As String = Language.Null
        Dim avenabl As String = Language.Null

        Dim BiosManufacturer As String = Trim(Me.Escape(computer.BIOSManufacturer))
        Dim BiosVersion As String = Trim(computer.BIOSVersion)
        Dim BiosDate As String = Trim(computer.BIOSDate)
        Dim i As Integer = 1

        ' Picks the antivirus values. With one entry, that entry is used whatever its name. With
        ' several, names containing MalwareBytesNamePattern are ignored, earlier entries count
        ' only when Enabled, and the last entry counts regardless; a later pick overwrites an
        ' earlier one. Example: A enabled, B disabled, C disabled gives A at i = 1, B skipped at i
        ' = 2, and C taken at i = 3. An empty list leaves the Language.Null defaults.
        For Each avTemp As Antivirus In AntivirusRecived
            If AntivirusRecived.Count > 1 Then
                If Not avTemp.Name.Contains(Language.MalwareBytesNamePattern) Then
                    If i < AntivirusRecived.Count Then
                        If avTemp.Enabled = True Then
                            av = avTemp.Name
                            avup = avTemp.Updated
                            avenabl = avTemp.Enabled
                        End If
                    Else
                        av = avTemp.Name
                        avup = avTemp.Updated
                        avenabl = avTemp.Enabled
                    End If
                End If
            Else
                av = avTemp.Name
                avup = avTemp.Updated
                avenabl = avTemp.Enabled
            End If


            i += 1
        Next
        ' Uses the computer's own Antivirus value only when av is still Nothing after the loop.
        If av Is Nothing Then
            av = computer.Antivirus.ToString
        End If
        Dim Office As String = Trim(computer.Office)
        Dim Resolution As String = Trim(computer.Resolution)
        Dim Enable As String = Trim(computer.Enable)
        Dim Return_ As Object = Nothing
        '============================================
        Dim table As TableList
        table = TableList.Computer
        ' The same where text drives the existence check, the GetComputer reload and the final
        ' update, so all three address the same row.
        Dim where As String = Language.sql_inventorycomputer_alreadyexist_where & Me.Escape(Serial) & Language.aT
        ' An empty serial falls back to matching by name; ComputerName has already been escaped
        ' above.
        If Serial.ToString.Length = 0 Then
            where = Language.sql_inventorycomputer_alreadyexist_kaspersky1 & ComputerName & Language.aT
        End If
        Dim UserName As String = Language.Null
        If User IsNot Nothing Then
            UserName = User.Username
        End If
        ' CheckAlreadyExists controls the whole flow: 0 or less means insert, 1 to 999999 means
        ' update.
        Dim CheckAlreadyExists As Integer = Me.AlreadyExist(table, where, New Dictionary(Of String, Object) From {
                {Language.computername_alreadyexist, ComputerName}
        }, Nothing)

        ' The insert path writes no Conditions or PurchaseDate, and sets both the insert and the
        ' update dates to DatePC.
        If CheckAlreadyExists <= 0 Then
            Dim param As New List(Of DbParameter)
            Me.AddParameters(param, New Dictionary(Of String, Object) From {
                {Language.COMPUTERNAME.NAME, Trim(computer.ComputerName)},
                {Language.COMPUTER_USER.NAME, UserName},
                {Language.manufacturer.Name, Trim(computer.Manufacturer)},
                {Language.model.NAME, Trim(computer.Model)},
                {Language.systemtypecol.NAME, Trim(computer.SystemType)},
                {Language.physicalMemory.name, Trim(computer.PhisycalMemory)},
    {Language.SERIALNUMBER.NAME, Serial},
    {Language.Firewall.Name, wf},
    {Language.av.name, av},
                {Language.avenabled.NAME, avenabl},
                {Language.avupdated.NAME, avup},
                {Language.biosmanufacturer.NAME, Trim(computer.BIOSManufacturer)},
                {Language.biosversion.NAME, BiosVersion},
                {Language.biosreleasedate.NAME, BiosDate},
                {Language.office.name, Office},
                {Language.Resolution.NAME, Resolution},
                {Language.Notebook.NAME, Notebook},
                {Language.MonitorSize.NAME, MonitorSize},
                {Language.date_update.NAME, DatePC},
                {Language.Agent.NAME, Language.ITassetTool},
                {Language.AgentVersion.NAME, Language.ProductVersion},
                {Language.date_insert.NAME, DatePC},
                {Language.Domain.Name, Trim(computer.Domain)},
                {Language.uptime.Name, UpTime.ToString}
            })
            Return_ = Me.Query(Language.sql_inventorycomputer_insert, param.ToArray)
            Logger.Log(Logger.ErrorLevel.LOG_DEBUG, Language.sql_inventorycomputer_insertcom & ComputerName, 0)
        End If


        Dim Conditions As String = Language.sql_inventorycomputer_insertconditions

        If CheckAlreadyExists > 0 AndAlso CheckAlreadyExists <= 999999 Then
            ' A stored purchase date whose text is longer than one character replaces the incoming
            ' one, so a date already on record wins over the agent's value.
            Dim ComputerTmp() As Computer = Me.GetComputer(where, True)
            If ComputerTmp.Count > 0 Then
                If ComputerTmp(0).PurchaseDate.ToString.Length > 1 Then
                    PurchaseDate = ComputerTmp(0).PurchaseDate
                End If
            End If
            Dim TabVarHDExpirationDays As New List(Of TabVar)
            ' Warranty years come from a table variable looked up with CheckAlreadyExists and are
            ' multiplied by 365. Without that variable the limit is 365 days; a value of 3 gives
            ' 1095 days.
            TabVarHDExpirationDays = Me.GetTabVar(Language.PRODUCT_LIFECYCLE_HDD_warranty_expiration_days, CheckAlreadyExists, Nothing, Nothing, Language.Null)
            Dim numer_of_days As Integer
            If TabVarHDExpirationDays Is Nothing OrElse TabVarHDExpirationDays.Count = 0 Then
                numer_of_days = 365
            Else
                numer_of_days = 365 * TabVarHDExpirationDays(0).Value
            End If
            ' A purchase date of 0 or less selects PurchaseDatenotavailable. A purchase at most
            ' numer_of_days days ago selects Language.ITassetTool, and an older one keeps
            ' sql_inventorycomputer_insertconditions. Example: with 1095 days allowed, a purchase
            ' 500 days ago selects the second case.
            If PurchaseDate <= 0 Then
                Conditions = Language.PurchaseDatenotavailable
            ElseIf DateDiff(DateInterval.Day, ManagementDate.EpochToDateTime(PurchaseDate), Now()) <= numer_of_days Then
                Conditions = Language.ITassetTool

            Else
                Conditions = Language.sql_inventorycomputer_insertconditions
            End If

            ' There are four update variants. The resolution column is written only when
            ' Resolution is non-empty, so an empty reading keeps the stored value, and the user
            ' column is written only when User is given. The statements are otherwise identical,
            ' so any column change must be made in all four.
            If Resolution.Length > 0 Then
                If User Is Nothing Then
                    Return_ = Me.Query(Language.sql_inventorycomputer_update_set & ComputerName & Language.sql_inventorycomputer_update_set_datepc & DatePC & Language.sql_inventorycomputer_update_set_com & Manufacturer & Language.sql_inventorycomputer_update_set_model & Model & Language.sql_inventorycomputer_update_set_systemtype & SystemType & Language.sql_inventorycomputer_update_set_phisycalmemory & PhisycalMemory & Language.sql_inventorycomputer_update_set_wf & Me.Escape(wf) & Language.sql_inventorycomputer_update_set_av & Me.Escape(av) & Language.sql_inventorycomputer_update_set_office & Me.Escape(Office) & Language.sql_inventorycomputer_update_set_resolution & Me.Escape(Resolution) & Language.sql_inventorycomputer_update_set_enable & Me.Escape(Enable) & Language.sql_inventorycomputer_update_set_monitorsize & Me.Escape(MonitorSize) & Language.sql_inventorycomputer_update_set_purcharseDate & PurchaseDate & Language.sql_inventorycomputer_update_set_conditions & Conditions & Language.sql_inventorycomputer_update_set_avenabled & Me.Escape(avenabl) & Language.sql_inventorycomputer_update_set_avupdated & Me.Escape(avup) & Language.sql_inventorycomputer_update_set_biosmanufact & BiosManufacturer & Language.sql_inventorycomputer_update_set_biosversion & Me.Escape(BiosVersion) & Language.sql_inventorycomputer_update_set_biosdate & Me.Escape(BiosDate) & Language.sql_inventorycomputer_update_set_upinterval & UpTime.ToString & Language.aT & WhereClause & where)
                Else
                    Return_ = Me.Query(Language.sql_inventorycomputer_update_set & ComputerName & Language.sql_inventorycomputer_update_set_user & Me.Escape(User.Username) & Language.sql_inventorycomputer_update_set_datepc & DatePC & Language.sql_inventorycomputer_update_set_com & Manufacturer & Language.sql_inventorycomputer_update_set_model & Model & Language.sql_inventorycomputer_update_set_systemtype & SystemType & Language.sql_inventorycomputer_update_set_phisycalmemory & PhisycalMemory & Language.sql_inventorycomputer_update_set_wf & Me.Escape(wf) & Language.sql_inventorycomputer_update_set_av & Me.Escape(av) & Language.sql_inventorycomputer_update_set_office & Me.Escape(Office) & Language.sql_inventorycomputer_update_set_resolution & Me.Escape(Resolution) & Language.sql_inventorycomputer_update_set_enable & Me.Escape(Enable) & Language.sql_inventorycomputer_update_set_monitorsize & Me.Escape(MonitorSize) & Language.sql_inventorycomputer_update_set_purcharseDate & PurchaseDate & Language.sql_inventorycomputer_update_set_conditions & Conditions & Language.sql_inventorycomputer_update_set_avenabled & Me.Escape(avenabl) & Language.sql_inventorycomputer_update_set_avupdated & Me.Escape(avup) & Language.sql_inventorycomputer_update_set_biosmanufact & BiosManufacturer & Language.sql_inventorycomputer_update_set_biosversion & Me.Escape(BiosVersion) & Language.sql_inventorycomputer_update_set_biosdate & Me.Escape(BiosDate) & Language.sql_inventorycomputer_update_set_upinterval & UpTime.ToString & Language.aT & WhereClause & where)
                End If
            Else
                If User Is Nothing Then
                    Return_ = Me.Query(Language.sql_inventorycomputer_update_set & ComputerName & Language.sql_inventorycomputer_update_set_datepc & DatePC & Language.sql_inventorycomputer_update_set_com & Manufacturer & Language.sql_inventorycomputer_update_set_model & Model & Language.sql_inventorycomputer_update_set_systemtype & SystemType & Language.sql_inventorycomputer_update_set_phisycalmemory & PhisycalMemory & Language.sql_inventorycomputer_update_set_wf & Me.Escape(wf) & Language.sql_inventorycomputer_update_set_av & Me.Escape(av) & Language.sql_inventorycomputer_update_set_office & Me.Escape(Office) & Language.sql_inventorycomputer_update_set_enable & Me.Escape(Enable) & Language.sql_inventorycomputer_update_set_monitorsize & Me.Escape(MonitorSize) & Language.sql_inventorycomputer_update_set_purcharseDate & PurchaseDate & Language.sql_inventorycomputer_update_set_conditions & Conditions & Language.sql_inventorycomputer_update_set_avenabled & Me.Escape(avenabl) & Language.sql_inventorycomputer_update_set_avupdated & Me.Escape(avup) & Language.sql_inventorycomputer_update_set_biosmanufact & BiosManufacturer & Language.sql_inventorycomputer_update_set_biosversion & Me.Escape(BiosVersion) & Language.sql_inventorycomputer_update_set_biosdate & Me.Escape(BiosDate) & Language.sql_inventorycomputer_update_set_upinterval & UpTime.ToString & Language.aT & WhereClause & where)
                Else
                    Return_ = Me.Query(Language.sql_inventorycomputer_update_set & ComputerName & Language.sql_inventorycomputer_update_set_user & Me.Escape(User.Username) & Language.sql_inventorycomputer_update_set_datepc & DatePC & Language.sql_inventorycomputer_update_set_com & Manufacturer & Language.sql_inventorycomputer_update_set_model & Model & Language.sql_inventorycomputer_update_set_systemtype & SystemType & Language.sql_inventorycomputer_update_set_phisycalmemory & PhisycalMemory & Language.sql_inventorycomputer_update_set_wf & Me.Escape(wf) & Language.sql_inventorycomputer_update_set_av & Me.Escape(av) & Language.sql_inventorycomputer_update_set_office & Me.Escape(Office) & Language.sql_inventorycomputer_update_set_enable & Me.Escape(Enable) & Language.sql_inventorycomputer_update_set_monitorsize & Me.Escape(MonitorSize) & Language.sql_inventorycomputer_update_set_purcharseDate & PurchaseDate & Language.sql_inventorycomputer_update_set_conditions & Conditions & Language.sql_inventorycomputer_update_set_avenabled & Me.Escape(avenabl) & Language.sql_inventorycomputer_update_set_avupdated & Me.Escape(avup) & Language.sql_inventorycomputer_update_set_biosmanufact & BiosManufacturer & Language.sql_inventorycomputer_update_set_biosversion & Me.Escape(BiosVersion) & Language.sql_inventorycomputer_update_set_biosdate & Me.Escape(BiosDate) & Language.sql_inventorycomputer_update_set_upinterval & UpTime.ToString & Language.aT & WhereClause & where)
                End If
            End If
            Logger.Log(Logger.ErrorLevel.LOG_DEBUG, Language.sql_inventorycomputer_updatecom & ComputerName, 0)
        End If

        ' Return_ is Nothing when the Query failed or when neither branch ran.
        If Return_ Is Nothing Then Return False

        Return True
    End Function


    ''' <summary>
    ''' Reads the current not-approved count for the row matched by SerialComputer. It writes the
    ''' count back changed by NotApprovedNumber and clamped at 0, while a delta of 0 resets the
    ''' count to 0. Example: a stored 3 with -1 gives 2, and a stored 0 with -1 gives Math.Max(-1,
    ''' 0) = 0.
    ''' </summary>
    Public Function UpdateNotApproved(SerialComputer As String, NotApprovedNumber As Integer) As Object
        Dim number_not_approved = 0
        Dim sql As String = Language.sql_selectnotapproved & Me.Escape(SerialComputer) & Language.Apici
        Dim conn As DbConnection
        conn = GetConnessione()


        If conn.State <> ConnectionState.Open Then

            conn.Close()
            conn.Open()

        End If
        If conn.State = ConnectionState.Connecting Then
            System.Threading.Thread.Sleep(10000)
        End If
        ' Read errors are swallowed, leaving the base count at 0, so the delta is then applied to
        ' 0.
        Using reader As DbDataReader = Me.QueryReaderStart(sql, Nothing)
            Try
                While reader.Read
                    number_not_approved = reader(Language.NOTAPPROVED)
                End While
            Catch ex As Exception
            End Try
        End Using

        Dim Return_ As Object = Nothing
        ' A delta of 0 does not add anything; it writes 0 directly.
        If NotApprovedNumber = 0 Then
            Return_ = Me.Query(Language.sql_updatenotapproved & NotApprovedNumber & Language.sql_inventorycomputer_update_set_where & Me.Escape(SerialComputer) & Language.aT)
        Else
            Return_ = Me.Query(Language.sql_updatenotapproved & Math.Max(number_not_approved + NotApprovedNumber, 0) & Language.sql_inventorycomputer_update_set_where & Me.Escape(SerialComputer) & Language.aT)
        End If
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, Language.UPDATNOTAPPROVED & SerialComputer, 0)
        If Return_ Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Inserts one video adapter row. RAM is late-bound, so Int(RAM) needs a numeric value, and
    ''' negative values are stored as 0.
    ''' </summary>
    Public Function AddVideo(Id_Computer, Name, RAM, DriverVersion, DriverDate, DatePC) As Boolean
        Dim param As New List(Of DbParameter)
        If Int(RAM) < 0 Then RAM = 0
        Me.AddParameters(param, New Dictionary(Of String, Object) From {
            {Language.unique_id_computer.Name, Id_Computer},
                {Language.Name, Name},
                {Language.RAM.NAME, RAM},
                {Language.DriverVersion.NAME, DriverVersion},
                {Language.DriverDate.NAME, DriverDate},
                {Language.date_insert.NAME, DatePC}
        })
        Dim Return_ As Object = Me.Query(Language.sql_inventorycomputer_insert_video, param.ToArray)
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, Language.sql_inventorycomputer_insert_videocom & Id_Computer & Language.minus & Name, 0)
        If Return_ Is Nothing Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Inserts one network adapter row, passing every value unchanged as a parameter and logging
    ''' the computer id and adapter name.
    ''' </summary>
    Public Function AddNetwork(Id_Computer, Name, Enabled, DHCPEnabled, IPAddress, IPSubnet, DefaultIPGateway, DNS, MACAddress, DatePC) As Boolean
        Dim param As New List(Of DbParameter)
        Me.AddParameters(param, New Dictionary(Of String, Object) From {
            {Language.unique_id_computer.Name, Id_Computer},
                {Language.Name, Name},
                {Language.network_enabled.NAME, Enabled},
                {Language.dhcp_enabled.NAME, DHCPEnabled},
                {Language.ipaddress.NAME, IPAddress},
                {Language.ipsubnet.NAME, IPSubnet},
                {Language.dns.NAME, DNS},
                {Language.defaultipgateway.NAME, DefaultIPGateway},
                {Language.macaddress.NAME, MACAddress},
                {Language.date_insert.NAME, DatePC}
        })
        Dim Return_ As Object = Me.Query(Language.sql_inventorycomputer_insert_network, param.ToArray)
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, Language.sql_inventorycomputer_insert_networkcom & Id_Computer & Language.minus & Name, 0)
        If Return_ Is Nothing Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Inserts an SNMP OID mapping row, with Type stored in the uavendor column; the log names
    ''' NewOID and Type.
    ''' </summary>
    Public Function AddMIB(Vendor, Type, OldOID, NewOID, Modificator, Options, DatePC) As Boolean
        Dim param As New List(Of DbParameter)
        Me.AddParameters(param, New Dictionary(Of String, Object) From {
            {Language.vendor.Name, Vendor},
                {Language.uavendor.NAME, Type},
                {Language.oldoid.NAME, OldOID},
                {Language.newoid.NAME, NewOID},
                {Language.uamodificator.NAME, Modificator},
                {Language.snmp_option.NAME, Options},
                {Language.date_insert.NAME, DatePC}
        })
        Dim Return_ As Object = Me.Query(Language.sql_inventorysmpsettings_insert_oid, param.ToArray)
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, Language.sql_inventorysmpsettings_insert_oidlog & NewOID & Language.sql_inventorysmpsettings_insert_oidlog_for & Type, 0)
        If Return_ Is Nothing Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Translates the reported manufacturer code to a name through strCollection before inserting
    ''' the display row. The dictionary is rebuilt on every call. Its keys must stay distinct,
    ''' because Dictionary.Add throws ArgumentException on a duplicate key; several codes do map to
    ''' the same name.
    ''' </summary>
    Public Function AddDisplay(Id_Computer, Name, Manufacturer, Serial, Resolution, Size, DatePC) As Boolean
        Dim param As New List(Of DbParameter)
        Dim strCollection As New Dictionary(Of String, String)
        strCollection.Add(Language.AC_, Language.DELL)
        strCollection.Add(Language.AD8008, Language.AOC)
        strCollection.Add(Language.ACI_, Language.ACI_)
        strCollection.Add(Language.IU601, Language.Apple)
        strCollection.Add(Language.AC_2, Language.Acer)
        strCollection.Add(Language.AX_2, Language.Acer2)
        strCollection.Add(Language.AS_, Language.Acer3)
        strCollection.Add(Language.AP_, Language.Acer4)
        strCollection.Add(Language.ACI_2, Language.AOC)
        strCollection.Add(Language.AF_, Language.Acer5)
        strCollection.Add(Language.AS_2, Language.Asus)
        strCollection.Add(Language.ATV_, Language.Asus2)
        strCollection.Add(Language.AV_, Language.AV_)
        strCollection.Add(Language.AW_, Language.AW_)
        strCollection.Add(Language.AZ_, Language.Asus3)
        strCollection.Add(Language.ACI_3, Language.Asustek)
        strCollection.Add(Language.AL1713, Language.Acer6)
        strCollection.Add(Language.AZ_2, Language.Asus4)
        strCollection.Add(Language.BD_, Language.Sony)
        strCollection.Add(Language.BE_, Language.Asus4)
        strCollection.Add(Language.SD_, Language.Benq)
        strCollection.Add(Language.BN_, Language.BenQ2)
        strCollection.Add(Language.BN_2, Language.BenQ3)
        strCollection.Add(Language.BNQ_, Language.BenQ4)
        strCollection.Add(Language.BQ_, Language.BenQ5)
        strCollection.Add(Language.BW_, Language.Gateway)
        strCollection.Add(Language.CND_, Language.HP2)
        strCollection.Add(Language.CTL_, Language.HP2)
        strCollection.Add(Language.CMN_, Language.Chimei)
        strCollection.Add(Language.CPL_, Language.Compal)
        strCollection.Add(Language.CS_, Language.Canosa)
        strCollection.Add(Language.CY_, Language.CY_)
        strCollection.Add(Language.DC_, Language.Sony2)
        strCollection.Add(Language.DPP_, Language.DELL2)
        strCollection.Add(Language.DPR_, Language.DELL3)
        strCollection.Add(Language.DEL, Language.DELL4)
        strCollection.Add(Language.DMS_, Language.Acer3)
        strCollection.Add(Language.DO, Language.BenQ3)
        strCollection.Add(Language.EH_, Language.Realtek)
        strCollection.Add(Language.EPI_, Language.Epiphan)
        strCollection.Add(Language.ENC_, Language.Eonic)
        strCollection.Add(Language.ER_, Language.Epiphan)
        strCollection.Add(Language.FG_, Language.Goldstar)
        strCollection.Add(Language.GSM, Language.GSM)
        strCollection.Add(Language.MICROSOFT, Language.MICROSOFT2)
        strCollection.Add(Language.HP, Language.BenQ3)
        strCollection.Add(Language.HP_2, Language.HP3)
        strCollection.Add(Language.HP_3, Language.HP4)
        strCollection.Add(Language.HWP, Language.HP5)
        strCollection.Add(Language.IN_, Language.Acer7)
        strCollection.Add(Language.KDSLIF, Language.Acer7)
        strCollection.Add(Language.KDSJNS, Language.Key_Digital_Systems_JNS)
        strCollection.Add(Language.KDS, Language.KDS)
        strCollection.Add(Language.IQT_, Language.Iiyama)
        strCollection.Add(Language.IX_, Language.Axion)
        strCollection.Add(Language.IVM_, Language.Iiyama2)
        strCollection.Add(Language.LCD1900, Language.Canosa)
        strCollection.Add(Language.LCD1600, Language.Samsung)
        strCollection.Add(Language.LEN_, Language.Lenovo)
        strCollection.Add(Language.LPL_, Language.Lenovo)
        strCollection.Add(Language.MAX_, Language.Sceptre)
        strCollection.Add(Language.MAT17, Language.MAT17_2)
        strCollection.Add(Language.MEI_3, Language.PurchaseDatenotavailable)
        strCollection.Add(Language.MEI_2, Language.BenQ3)
        strCollection.Add(Language.MEI_, Language.Canosa)
        strCollection.Add(Language.MEL_, Language.Acer3)
        strCollection.Add(Language.MONONLY, Language.Hewlett)
        Dim Manufacturerconversion As String = Language.Null
        ' A code missing from the table throws KeyNotFoundException, and a Nothing code throws
        ' ArgumentNullException. Both are caught, and the raw Manufacturer is stored instead.
        Try
            Manufacturerconversion = strCollection(Manufacturer)

        Catch ex As Exception
            Manufacturerconversion = Manufacturer
        End Try
        ' Size is written into the Display_type column, and the log line ends with the display
        ' serial.
        Me.AddParameters(param, New Dictionary(Of String, Object) From {
            {Language.unique_id_computer.Name, Id_Computer},
                {Language.Name, Name},
                {Language.manufacturer.Name, Manufacturerconversion},
                {Language.SERIALNUMBER.NAME, Serial},
                {Language.Resolution.NAME, Resolution},
                {Language.Display_type.Name, Size},
                {Language.date_insert.NAME, DatePC}
        })
        Dim Return_ As Object = Me.Query(Language.sql_inventorycomputer_insert_display, param.ToArray)
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, Language.sql_inventorycomputer_insert_displaylog & Id_Computer & Language.sql_inventorysmpsettings_insert_oidlog_for & Serial, 0)
        If Return_ Is Nothing Then Return False
        Return True
    End Function

End Class
