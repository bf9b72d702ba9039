' Stores and reads the single configuration record, reports the database size, and adds, updates
' or deletes report schedule rows. SetConfig and Setschedule share one pattern: AlreadyExist
' counts matching rows, then a parameterised insert runs when the count is zero or less, and
' otherwise an update is built by joining fixed text pieces with values passed through EscapeValue
' or Escape. Deleteschedule runs its delete only when a matching row is found. GetConfig makes
' sure the connection from GetConnessione is open before it reads through QueryReaderStart. Each
' write reports success as whether Query returned something other than Nothing, and logs an info
' entry whatever the outcome.
Imports System.Data.Common
Imports System.Management
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Windows.Forms
Imports System.Net.Mail

Partial Public Class Database

    ''' <summary>
    ''' Turns Nothing or DBNull into an empty string before escaping, so the joined update text
    ''' never hands a null to CStr; every other value is converted with CStr and then passed to
    ''' Escape.
    ''' </summary>
    Private Function EscapeValue(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Escape(CStr(value))
    End Function

    ''' <summary>
    ''' The parameters are untyped and bound late. Values that get ToString called on them directly
    ''' (RegistryLog, SSLTSL, Guid, the SQL and AD fields, KEY, Persistence, Polling_minutes,
    ''' Antivirus, SQLPort) must not be Nothing, or the call throws before any query runs.
    ''' </summary>
    Public Function SetConfig(ServerPort, MaxDayToKeep, CaptureException, SmtpServer, SmtpPort, SmtpUser, SmtpPassword, ErrorLevel, RegistryLog, MailFrom, SSLTSL, Guid, MSSqlIstance, SQLUser, SQLPassword, KEY, Persistence, domain_AD, Admin_AD, Password_AD, Polling_minutes, Antivirus, SQLPort) As Boolean
        Dim QRE
        ' The connection is fetched here only so it can be closed before the insert when Is_MSSQL
        ' is set.
        Dim conna As DbConnection = GetConnessione()
        Dim str_Key As String = KEY
        Dim paramconfig As New List(Of DbParameter)
        ' The parameter list is built up front, but only the insert branch uses it.
        AddParameters(paramconfig, New Dictionary(Of String, Object) From {
            {ur.ux.qq_4, ServerPort},
            {ur.ux.qR_3, MaxDayToKeep},
            {ur.ux.qr_4, CaptureException},
            {ur.ux.qS, SmtpServer},
            {ur.ux.qs_4, SmtpPort},
            {ur.ux.qT, SmtpUser},
            {ur.ux.qt_4, SmtpPassword},
            {ur.ux.qU_3, ErrorLevel},
            {ur.ux.qu_4, RegistryLog},
            {ur.ux.qV, MailFrom},
            {ur.ux.qv_4, SSLTSL.ToString},
            {ur.ux.qW, MSSqlIstance.ToString},
            {ur.ux.qw_4, SQLUser.ToString},
            {ur.ux.qX, SQLPassword.ToString},
            {ur.ux.qx_4, str_Key.ToString},
            {ur.ux.qY_3, Guid.ToString},
            {ur.ux.qy_4, Persistence.ToString},
            {ur.ux.qZ_3, domain_AD.ToString},
            {ur.ux.qz_4, Admin_AD.ToString},
            {ur.ux.RA, Password_AD.ToString},
            {ur.ux.Ra_2, Polling_minutes.ToString},
            {ur.ux.fU, Antivirus.ToString},
            {ur.ux.RB, SQLPort.ToString}
        })
        Dim config_data_already_present As Integer

        ' An empty value dictionary is passed, so this is a plain count of configuration rows. A
        ' result of zero or less picks the insert path.
        config_data_already_present = AlreadyExist(TableList.Config, ur.ux.Rb_2, New Dictionary(Of String, Object), Nothing)
        If config_data_already_present <= 0 Then

            If Is_MSSQL = True Then
                conna.Close()
            End If


            QRE = Query(ur.ux.RC, paramconfig.ToArray)
        Else
            ' Every column is rewritten in one statement, so the order of the ur.ux text pieces
            ' must match the order of the values. Columns that skip EscapeValue go through
            ' Escape(value.ToString) directly.
            QRE = Query(ur.ux.Rc_2 & EscapeValue(ServerPort) & ur.ux.RD_1 & EscapeValue(MaxDayToKeep) & ur.ux.Rd_2 & EscapeValue(CaptureException) & ur.ux.RE_1 & EscapeValue(SmtpServer) & ur.ux.Re_2 & EscapeValue(SmtpPort) & ur.ux.RF_1 & EscapeValue(SmtpUser) & ur.ux.Rf_2 & EscapeValue(SmtpPassword) & ur.ux.RG_1 & EscapeValue(ErrorLevel) & ur.ux.Rg_2 & Escape(RegistryLog.ToString) & ur.ux.RH_1 & EscapeValue(MailFrom) & ur.ux.Rh_2 & Escape(SSLTSL.ToString) & ur.ux.RI_1 & Escape(Guid.ToString) & ur.ux.Ri_2 & Escape(MSSqlIstance.ToString) & ur.ux.RJ_1 & Escape(SQLUser.ToString) & ur.ux.Rj_2 & Escape(SQLPassword.ToString) & ur.ux.RK & Escape(KEY.ToString) & ur.ux.Rk_2 & Escape(Persistence.ToString) & ur.ux.RL_1 & Escape(domain_AD.ToString) & ur.ux.Rl_2 & Escape(Admin_AD.ToString) & ur.ux.RM_1 & Escape(Password_AD.ToString) & ur.ux.Rm_2 & Escape(Polling_minutes.ToString) & ur.ux.RN_1 & Escape(Antivirus.ToString) & ur.ux.Rn_2 & Escape(SQLPort.ToString) & ur.ux.aT)
        End If

        ' Logged whether or not the write succeeded.
        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.RO, 0)
        Try
            ' After saving, a file at the startup path plus a fixed name is removed if Dir finds
            ' it. The empty Catch keeps a delete failure from changing the return value.
            Dim F_DB As String = Application.StartupPath & ur.ux.MP
            If Not Dir(F_DB) = "" Then
                My.Computer.FileSystem.DeleteFile(F_DB)
            End If
        Catch ex As Exception
        End Try


        ' QRE is untyped, so only Nothing counts as failure. Any other returned object is reported
        ' as success.
        If QRE Is Nothing Then
            Return False

        End If
        Return True


    End Function
    ''' <summary>
    ''' Returns an IATConfig built from the configuration row, or Nothing when no row is read. If
    ''' several rows come back, the last one wins. The loop runs eleven passes whatever happens,
    ''' reopening the connection whenever it is closed. A connection that still is not Open makes
    ''' the method throw rather than return Nothing.
    ''' </summary>
    Public Function GetConfig(Optional original As Boolean = False) As ITAssetTool.DataType.IATConfig
        Dim conna As DbConnection = GetConnessione()

        Dim C As String = ur.ux.Ro_2
        Dim iat_config As ITAssetTool.DataType.IATConfig = Nothing

        For tentativi As Integer = 0 To 10
            If conna Is Nothing Then conna = GetConnessione()
            If conna.State = ConnectionState.Closed Then
                ' The connection string is rebuilt on each reopen, using MSSQL_parameters only
                ' when Is_MSSQL is set.
                conna.ConnectionString = If(Is_MSSQL, GetConnectionString(Nothing, MSSQL_parameters, True), GetConnectionString(Nothing, Nothing, False))
                conna.Open()
            End If

            If conna.State <> ConnectionState.Open Then

                Throw New Exception(ur.ux.RP)
            End If
            If conna.State = ConnectionState.Connecting Then
                System.Threading.Thread.Sleep(10000)
            End If
            If conna.State = ConnectionState.Connecting Then
                System.Threading.Thread.Sleep(10000)
            End If

            If conna.State <> ConnectionState.Open Then
                conna.Close()

                Try
                    conna.Open()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try


            End If
        Next

        Using sqlreader = QueryReaderStart(C, Nothing)
            Try
                While sqlreader.Read

                    ' The stored password column is decrypted with AES_Decrypt, using pippa as the
                    ' key. A decrypt failure lands in the Catch below, so the result keeps its
                    ' earlier value.
                    Dim pw As String = AES.AES_Decrypt(sqlreader(ur.ux.Rp_2), pippa)

                    Dim res = sqlreader(ur.ux.DO).ToString
                    ' When original is False, the host part of the instance value (the text before
                    ' "\") is compared case-insensitively with this machine's name. Example: the
                    ' stored value "HOST1\INST" on machine host1 splits into {"HOST1","INST"} and
                    ' becomes ur.ux.RQ & "INST". A value naming another host is left unchanged.
                    If original = False Then
                        Try
                            Dim res0 = res.ToString.Split("\")
                            If Environment.MachineName.ToLower = res0(0).ToLower Then

                                If res.Count > 1 Then
                                    res = ur.ux.RQ & res0(1)
                                Else
                                    res = ur.ux.B
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                    End If
                    ' Arguments are positional, so they must follow the IATConfig constructor
                    ' order. The third one is always True, and several text columns are trimmed.
                    iat_config = New ITAssetTool.DataType.IATConfig(sqlreader(ur.ux.Rq_2), sqlreader(ur.ux.RR).ToString, True, sqlreader(ur.ux.Rr_2).ToString, sqlreader(ur.ux.RS), sqlreader(ur.ux.Rs_2).ToString, sqlreader(ur.ux.RT_1).ToString, sqlreader(ur.ux.Rt_2), sqlreader(ur.ux.RU), sqlreader(ur.ux.Ru_2).ToString, sqlreader(ur.ux.RV), res, sqlreader(ur.ux.Rv_2).ToString, pw.ToString, sqlreader(ur.ux.RW).ToString, sqlreader(ur.ux.Rw_2).ToString, Trim(sqlreader(ur.ux.RX).ToString), Trim(sqlreader(ur.ux.Rx_2).ToString), Trim(sqlreader(ur.ux.RY).ToString), sqlreader(ur.ux.Ry_2).ToString, Trim(sqlreader(ur.ux.RZ).ToString), Trim(sqlreader(ur.ux.Ef).ToString), Trim(sqlreader(ur.ux.Rz_2).ToString))
                End While
            Catch ex As Exception
                ' The error goes to the console and to the log with the connection state and stack
                ' trace, then whatever iat_config holds is still returned.
                Console.WriteLine(Now & ur.ux.rA_3 & ex.ToString)
                Logger.Log(Logger.ErrorLevel.LOG_WARNING, ur.ux.ra_4 & CStr(conna.State) & ur.ux.rB_3 & Environment.StackTrace, 0)
            End Try
            Return iat_config
        End Using

    End Function
    ''' <summary>
    ''' Sums the first element of each row's split value into an Integer and returns the total,
    ''' ur.ux.gb, then a unit text. The unit stays ur.ux.rC_3 unless a row's second element equals
    ''' ur.ux.rd.
    ''' </summary>
    Public Function GetDBSize() As String
        Dim conna As DbConnection = GetConnessione()
        Dim Q As String = ur.ux.rb_4
        If conna.State <> ConnectionState.Open Then

            ' A failed reopen is ignored here; the reader call below then decides whether anything
            ' is read.
            Try

                conna.Close()
                conna.Open()
            Catch ex As Exception
            End Try
        End If
        If conna.State = ConnectionState.Connecting Then
            System.Threading.Thread.Sleep(10000)
        End If
        Dim som As Integer = 0
        Dim me1 As String = ur.ux.rC_3

        Using sqlreader = QueryReaderStart(Q, Nothing)

            Try
                While sqlreader.Read
                    ' CallByName invokes the member named ur.ux.rD_3 on the column value, with
                    ' ur.ux.gb as its argument. The result is indexed as a pair: element 0 is
                    ' added to the total, and element 1 is compared with the unit.
                    Dim read = CallByName(sqlreader(ur.ux.rc_4), ur.ux.rD_3, CallType.Get, ur.ux.gb)
                    If read(1) = ur.ux.rd Then
                        me1 = read(1)
                    End If
                    ' The late-bound addition throws on non-numeric text. The empty Catch then
                    ' ends the loop, and the partial sum is returned.
                    som += read(0)
                End While
            Catch ex As Exception
            End Try
        End Using

        Return CStr(som) & ur.ux.gb & me1

    End Function

    ''' <summary>
    ''' Deletes a report schedule only when AlreadyExist finds a row matching all seven fields.
    ''' Otherwise a message box is shown, QRE stays unset and the method returns False.
    ''' </summary>
    Public Function Deleteschedule(Destination, type, frequency, day, hour, minute, filter) As Boolean
        Dim QRE
        Dim par As New List(Of DbParameter)
        AddParameters(par, New Dictionary(Of String, Object) From {
            {ur.ux.rE, Destination},
            {ur.ux.re_4, type},
            {ur.ux.rF, frequency},
            {ur.ux.rf_4, day},
            {ur.ux.rG, hour},
            {ur.ux.rg_4, minute},
            {ur.ux.rH, filter}
        })
        Dim report_data_already_present As Integer = AlreadyExist(TableList.Report, ur.ux.rh_4, New Dictionary(Of String, Object) From {
                {ur.ux.rE, Destination},
                {ur.ux.re_4, type},
                {ur.ux.rF, frequency},
                {ur.ux.rf_4, day},
                {ur.ux.rG, hour},
                {ur.ux.rg_4, minute},
                {ur.ux.rH, filter}
            }, Nothing)
        If report_data_already_present > 0 Then
            ' filter goes through Escape directly instead of EscapeValue, so it must not be
            ' Nothing.
            QRE = Query(ur.ux.rI_3 & EscapeValue(Destination) & ur.ux.ri & EscapeValue(type) & ur.ux.rJ & EscapeValue(frequency) & ur.ux.rj_4 & EscapeValue(day) & ur.ux.rK_3 & EscapeValue(hour) & ur.ux.rk_4 & EscapeValue(minute) & ur.ux.rL_3 & Escape(filter) & ur.ux.aT)
        Else
            MsgBox(ur.ux.rl)
        End If
        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.rM, 0)
        If QRE Is Nothing Then
            Return False

        End If
        Return True


    End Function
    ''' <summary>
    ''' Inserts or updates a report schedule. The existence check and the update's match use only
    ''' Destination, type and frequency. So calling again with the same three and a different day,
    ''' hour, minute, filter or qta rewrites that row instead of adding one.
    ''' </summary>
    Public Function Setschedule(Destination, type, frequency, day, hour, minute, filter, qta) As Boolean
        Dim QRE
        ' The match text is joined from the three escaped key values. The dictionary passed
        ' alongside also carries filter and qta.
        Dim report_data_already_present As Integer = AlreadyExist(TableList.Report, ur.ux.rm_4 & EscapeValue(Destination) & ur.ux.lx & EscapeValue(type) & ur.ux.rN_3 & EscapeValue(frequency) & ur.ux.aT, New Dictionary(Of String, Object) From {
                {ur.ux.rE, Destination},
                {ur.ux.re_4, type},
                {ur.ux.rF, frequency},
                {ur.ux.rH, filter},
                {ur.ux.rn, qta}
            }, Nothing)
        Dim par As New List(Of DbParameter)
        AddParameters(par, New Dictionary(Of String, Object) From {
            {ur.ux.rE, Destination},
            {ur.ux.re_4, type},
            {ur.ux.rF, frequency},
            {ur.ux.rf_4, day},
            {ur.ux.rG, hour},
            {ur.ux.rg_4, minute},
            {ur.ux.rH, filter},
            {ur.ux.rn, qta}
        })
        If report_data_already_present <= 0 Then

            QRE = Query(ur.ux.rO_3, par.ToArray)
        Else

            ' Example: a row already exists for Destination D, type T, frequency F. A call with
            ' those three and hour 8 sets that row's day, hour, minute, filter and qta from the
            ' arguments, with hour now 8.
            QRE = Query(ur.ux.ro_4 & EscapeValue(Destination) & ur.ux.rP_3 & EscapeValue(type) & ur.ux.rp_4 & EscapeValue(frequency) & ur.ux.rQ_3 & EscapeValue(day) & ur.ux.rq_4 & EscapeValue(hour) & ur.ux.rR_3 & EscapeValue(minute) & ur.ux.rr_4 & Escape(filter) & ur.ux.rS_3 & EscapeValue(qta) & ur.ux.rs_4 & EscapeValue(Destination) & ur.ux.ri & EscapeValue(type) & ur.ux.rJ & EscapeValue(frequency) & ur.ux.aT)
        End If


        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.rT, 0)
        If QRE Is Nothing Then
            Return False

        End If
        Return True


    End Function
End Class
