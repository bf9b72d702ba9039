Imports System.Data.Common
Imports System.Management
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Windows.Forms
Imports System.Net.Mail

Partial Public Class Database

    Private Function EscapeValue(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Escape(CStr(value))
    End Function

    Public Function SetConfig(ServerPort, MaxDayToKeep, CaptureException, SmtpServer, SmtpPort, SmtpUser, SmtpPassword, ErrorLevel, RegistryLog, MailFrom, SSLTSL, Guid, MSSqlIstance, SQLUser, SQLPassword, KEY, Persistence, domain_AD, Admin_AD, Password_AD, Polling_minutes, Antivirus, SQLPort) As Boolean
        Dim QRE
        Dim conna As DbConnection = GetConnessione()
        Dim str_Key As String = KEY
        Dim paramconfig As New List(Of DbParameter)
        AddParameters(paramconfig, New Dictionary(Of String, Object) From {
            {ur.ux.qq, ServerPort},
            {ur.ux.qR, MaxDayToKeep},
            {ur.ux.qr, CaptureException},
            {ur.ux.qS, SmtpServer},
            {ur.ux.qs, SmtpPort},
            {ur.ux.qT, SmtpUser},
            {ur.ux.qt, SmtpPassword},
            {ur.ux.qU, ErrorLevel},
            {ur.ux.qu, RegistryLog},
            {ur.ux.qV, MailFrom},
            {ur.ux.qv, SSLTSL.ToString},
            {ur.ux.qW, MSSqlIstance.ToString},
            {ur.ux.qw, SQLUser.ToString},
            {ur.ux.qX, SQLPassword.ToString},
            {ur.ux.qx, str_Key.ToString},
            {ur.ux.qY, Guid.ToString},
            {ur.ux.qy, Persistence.ToString},
            {ur.ux.qZ, domain_AD.ToString},
            {ur.ux.qz, Admin_AD.ToString},
            {ur.ux.RA, Password_AD.ToString},
            {ur.ux.Ra, Polling_minutes.ToString},
            {ur.ux.fU, Antivirus.ToString},
            {ur.ux.RB, SQLPort.ToString}
        })
        Dim config_data_already_present As Integer

        config_data_already_present = AlreadyExist(TableList.Config, ur.ux.Rb, New Dictionary(Of String, Object), Nothing)
        If config_data_already_present <= 0 Then

            If Is_MSSQL = True Then
                conna.Close()
            End If


            QRE = Query(ur.ux.RC, paramconfig.ToArray)
        Else
            QRE = Query(ur.ux.Rc & EscapeValue(ServerPort) & ur.ux.RD & EscapeValue(MaxDayToKeep) & ur.ux.Rd & EscapeValue(CaptureException) & ur.ux.RE & EscapeValue(SmtpServer) & ur.ux.Re & EscapeValue(SmtpPort) & ur.ux.RF & EscapeValue(SmtpUser) & ur.ux.Rf & EscapeValue(SmtpPassword) & ur.ux.RG & EscapeValue(ErrorLevel) & ur.ux.Rg & Escape(RegistryLog.ToString) & ur.ux.RH & EscapeValue(MailFrom) & ur.ux.Rh & Escape(SSLTSL.ToString) & ur.ux.RI & Escape(Guid.ToString) & ur.ux.Ri & Escape(MSSqlIstance.ToString) & ur.ux.RJ & Escape(SQLUser.ToString) & ur.ux.Rj & Escape(SQLPassword.ToString) & ur.ux.RK & Escape(KEY.ToString) & ur.ux.Rk & Escape(Persistence.ToString) & ur.ux.RL & Escape(domain_AD.ToString) & ur.ux.Rl & Escape(Admin_AD.ToString) & ur.ux.RM & Escape(Password_AD.ToString) & ur.ux.Rm & Escape(Polling_minutes.ToString) & ur.ux.RN & Escape(Antivirus.ToString) & ur.ux.Rn & Escape(SQLPort.ToString) & ur.ux.aT)
        End If

        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.RO, 0)
        Try
            Dim F_DB As String = Application.StartupPath & ur.ux.MP
            If Not Dir(F_DB) = "" Then
                My.Computer.FileSystem.DeleteFile(F_DB)
            End If
        Catch ex As Exception
        End Try


        If QRE Is Nothing Then
            Return False

        End If
        Return True


    End Function
    Public Function GetConfig(Optional original As Boolean = False) As ITAssetTool.DataType.IATConfig
        Dim conna As DbConnection = GetConnessione()

        Dim C As String = ur.ux.Ro
        Dim iat_config As ITAssetTool.DataType.IATConfig = Nothing

        For tentativi As Integer = 0 To 10
            If conna Is Nothing Then conna = GetConnessione()
            If conna.State = ConnectionState.Closed Then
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

                    Dim pw As String = AES.AES_Decrypt(sqlreader(ur.ux.Rp), pippa)

                    Dim res = CStr(sqlreader(ur.ux.DO).ToString)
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
                    iat_config = New ITAssetTool.DataType.IATConfig(sqlreader(ur.ux.Rq), sqlreader(ur.ux.RR).ToString, True, sqlreader(ur.ux.Rr).ToString, sqlreader(ur.ux.RS), sqlreader(ur.ux.Rs).ToString, sqlreader(ur.ux.RT).ToString, sqlreader(ur.ux.Rt), sqlreader(ur.ux.RU), sqlreader(ur.ux.Ru).ToString, sqlreader(ur.ux.RV), res, sqlreader(ur.ux.Rv).ToString, pw.ToString, sqlreader(ur.ux.RW).ToString, sqlreader(ur.ux.Rw).ToString, Trim(sqlreader(ur.ux.RX).ToString), Trim(sqlreader(ur.ux.Rx).ToString), Trim(sqlreader(ur.ux.RY).ToString), sqlreader(ur.ux.Ry).ToString, Trim(sqlreader(ur.ux.RZ).ToString), Trim(sqlreader(ur.ux.Ef).ToString), Trim(sqlreader(ur.ux.Rz).ToString))
                End While
            Catch ex As Exception
                Console.WriteLine(Now & ur.ux.rA & ex.ToString)
                Logger.Log(Logger.ErrorLevel.LOG_WARNING, ur.ux.ra & CStr(conna.State) & ur.ux.rB & Environment.StackTrace, 0)
            End Try
            Return iat_config
        End Using

    End Function
    Public Function GetDBSize() As String
        Dim conna As DbConnection = GetConnessione()
        Dim Q As String = ur.ux.rb
        If conna.State <> ConnectionState.Open Then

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
        Dim me1 As String = ur.ux.rC

        Using sqlreader = QueryReaderStart(Q, Nothing)

            Try
                While sqlreader.Read
                    Dim read = CallByName(sqlreader(ur.ux.rc), ur.ux.rD, CallType.Get, ur.ux.gb)
                    If read(1) = ur.ux.rd Then
                        me1 = read(1)
                    End If
                    som += read(0)
                End While
            Catch ex As Exception
            End Try
        End Using

        Return CStr(som) & ur.ux.gb & me1

    End Function

    Public Function Deleteschedule(Destination, type, frequency, day, hour, minute, filter) As Boolean
        Dim QRE
        Dim par As New List(Of DbParameter)
        AddParameters(par, New Dictionary(Of String, Object) From {
            {ur.ux.rE, Destination},
            {ur.ux.re, type},
            {ur.ux.rF, frequency},
            {ur.ux.rf, day},
            {ur.ux.rG, hour},
            {ur.ux.rg, minute},
            {ur.ux.rH, filter}
        })
        Dim report_data_already_present As Integer = AlreadyExist(TableList.Report, ur.ux.rh, New Dictionary(Of String, Object) From {
                {ur.ux.rE, Destination},
                {ur.ux.re, type},
                {ur.ux.rF, frequency},
                {ur.ux.rf, day},
                {ur.ux.rG, hour},
                {ur.ux.rg, minute},
                {ur.ux.rH, filter}
            }, Nothing)
        If report_data_already_present > 0 Then
            QRE = Query(ur.ux.rI & EscapeValue(Destination) & ur.ux.ri & EscapeValue(type) & ur.ux.rJ & EscapeValue(frequency) & ur.ux.rj & EscapeValue(day) & ur.ux.rK & EscapeValue(hour) & ur.ux.rk & EscapeValue(minute) & ur.ux.rL & Escape(filter) & ur.ux.aT)
        Else
            MsgBox(ur.ux.rl)
        End If
        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.rM, 0)
        If QRE Is Nothing Then
            Return False

        End If
        Return True


    End Function
    Public Function Setschedule(Destination, type, frequency, day, hour, minute, filter, qta) As Boolean
        Dim QRE
        Dim report_data_already_present As Integer = AlreadyExist(TableList.Report, ur.ux.rm & EscapeValue(Destination) & ur.ux.lx & EscapeValue(type) & ur.ux.rN & EscapeValue(frequency) & ur.ux.aT, New Dictionary(Of String, Object) From {
                {ur.ux.rE, Destination},
                {ur.ux.re, type},
                {ur.ux.rF, frequency},
                {ur.ux.rH, filter},
                {ur.ux.rn, qta}
            }, Nothing)
        Dim par As New List(Of DbParameter)
        AddParameters(par, New Dictionary(Of String, Object) From {
            {ur.ux.rE, Destination},
            {ur.ux.re, type},
            {ur.ux.rF, frequency},
            {ur.ux.rf, day},
            {ur.ux.rG, hour},
            {ur.ux.rg, minute},
            {ur.ux.rH, filter},
            {ur.ux.rn, qta}
        })
        If report_data_already_present <= 0 Then

            QRE = Query(ur.ux.rO, par.ToArray)
        Else

            QRE = Query(ur.ux.ro & EscapeValue(Destination) & ur.ux.rP & EscapeValue(type) & ur.ux.rp & EscapeValue(frequency) & ur.ux.rQ & EscapeValue(day) & ur.ux.rq & EscapeValue(hour) & ur.ux.rR & EscapeValue(minute) & ur.ux.rr & Escape(filter) & ur.ux.rS & EscapeValue(qta) & ur.ux.rs & EscapeValue(Destination) & ur.ux.ri & EscapeValue(type) & ur.ux.rJ & EscapeValue(frequency) & ur.ux.aT)
        End If


        Logger.Log(Logger.ErrorLevel.LOG_INFO, ur.ux.rT, 0)
        If QRE Is Nothing Then
            Return False

        End If
        Return True


    End Function
End Class
