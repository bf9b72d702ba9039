Imports System.IO
Imports App.Resources
Imports CommonLibrary
Imports MailKit.Net.Smtp
Imports MigraDoc.Rendering
Imports MimeKit
Imports MigraDoc.DocumentObjectModel

Namespace ReportEngine
''' <summary>
''' Report builds every PDF report in this class from one pattern and mails it. Each docToPDF_*
''' method creates a MigraDoc A4 section with a zero-padded bordered table, a first row of bold
''' labels, a "page X of Y" footer, and a header stacked as print note, logo, title and optional
''' filter line. It then renders with PdfDocumentRenderer, saves under the program's base directory,
''' waits, and hands the path to Send_Mail. The db field is shared state: Send_Mail,
''' docToPDF_PrintReport and docToPDF_Computer assign it, and elabora_report and ConsoleLog read it
''' without assigning it, so one of those must run first.
''' </summary>
Public Class Report
    ''' <summary>
    ''' Shared connection wrapper. It is reassigned from the current configuration before the
    ''' methods that read it run, and docToPDF_RepSAM declares its own local db that hides this
    ''' field.
    ''' </summary>
    Dim db As Database
    ''' <summary>
    ''' Relative file name of the header image. Every report appends it to
    ''' AppDomain.CurrentDomain.BaseDirectory, so the image file has to sit beside the program.
    ''' </summary>
    ReadOnly logo As String = TextResources.GetText20()
    ''' <summary>
    ''' Appended as the last piece of the string that decypher turns into the SMTP password key in
    ''' Send_Mail. Changing it changes the derived key, and a stored SmtpPassword encrypted under
    ''' the old key would then fail to decrypt.
    ''' </summary>
    Dim tocco As String = TextResources.GetText21()
    ''' <summary>
    ''' Sends one report file to one address. It first derives the AES key with cerchio, linea,
    ''' Rombo and decypher, then exits if destination is the GetText27 sentinel. Next it reloads the
    ''' database configuration, builds a MimeKit message with subject and body chosen from Type,
    ''' attaches the file if it exists, and sends it over MailKit SMTP. Failures in the SMTP stage
    ''' are logged by the inner Catch; any earlier failure is logged by the outer one. Nothing is
    ''' rethrown, so the Try blocks that callers wrap around this call never see a mail error.
    ''' </summary>
    Sub Send_Mail(destination As String, attaccement As String, Type As String)

        Try
            ' cerchio with 1 computes (1 + 2) / 2 = 1.5, which VB's banker's rounding turns into
            ' index 2. So this takes the third piece of GetText22 split on the letter o.
            Dim dk = cerchio(TextResources.GetText22(), 1)
            ' Wraps the selected piece between two copies of GetText23 before it goes into linea.
            Dim app = TextResources.GetText23() + dk + TextResources.GetText23()
            ' linea joins GetText24, the wrapped piece and GetText25 with GetText39 separators.
            ' Rombo then swaps one resource substring for the other across the whole result.
            Dim cyphered = Rombo(linea(TextResources.GetText24(), app, TextResources.GetText25()))
            ' cerchio with 9 computes (9 + 2) / 2 = 5.5, which rounds to 6. GetText26 must
            ' therefore split into at least seven pieces on the letter o, or the index throws and
            ' the outer Catch logs it.
            dk = cerchio(TextResources.GetText26(), 9)
            Dim CHY = cyphered + dk + TextResources.GetText23()
            ' CHY followed by tocco goes through decypher's alternating character shift. The
            ' result is the key later passed to AES_Decrypt for the SMTP password.
            Dim keyBase = decypher(CHY & tocco)
            ' The sentinel destination is checked only after the key work. A resource problem
            ' above is still logged even when no mail would be sent.
            If destination = TextResources.GetText27() Then Exit Sub

            Dim conf = DatabasePassword.GetInstance().GetConfig()
            ' GetInstance(True, conf) is picked only when both the instance name and the SQL user
            ' are non-empty; anything else falls back to GetInstance(False, conf). The same test
            ' is repeated in every method that opens the database.
            If conf.MSSqlIstance.ToString.Length > 0 AndAlso conf.SQLUser.Length > 0 Then
                db = Database.GetInstance(True, conf)
            Else
                db = Database.GetInstance(False, conf)
            End If
            ' conf is replaced with the configuration read through db. MailFrom, Domain_AD,
            ' SSLTSL, the SMTP server, port, user and password all come from this second read, not
            ' from the first one.
            conf = db.GetConfig(False)


            Dim message = New MimeMessage
            ' Sender and recipient share the GetText0 display name. Only the address parts differ.
            message.From.Add(New MailboxAddress(TextResources.GetText0(), conf.MailFrom))
            message.To.Add(New MailboxAddress(TextResources.GetText0(), destination))
            ' The subject is the report type followed by a fixed suffix, so each report kind gets
            ' its own subject line.
            message.Subject = Type + TextResources.GetText28()

            Dim bodyBuilder = New BodyBuilder
            ' The GetText29 type gets the fixed body GetText31. Every other type gets its own type
            ' name followed by GetText30.
            If Type = TextResources.GetText29() Then
                bodyBuilder.TextBody = TextResources.GetText31()
            Else
                bodyBuilder.TextBody = Type & TextResources.GetText30()
            End If

            ' A missing file does not stop the send. The message still goes out without an
            ' attachment, and a MEDIUM log entry records the path that was not found.
            If File.Exists(attaccement) Then
                bodyBuilder.Attachments.Add(attaccement)
            Else

                Logger.Log(Logger.ErrorLevel.MEDIUM, TextResources.GetText32() + attaccement, 0)

            End If

            ' ToMessageBody builds the MIME body from the builder as it stands now. The attachment
            ' therefore has to be added before this line to be included.
            message.Body = bodyBuilder.ToMessageBody()
            Using client As New SmtpClient
                Try
                    ' MailKit uses LocalDomain as the host name in its EHLO greeting. Here it is
                    ' taken from the configured Domain_AD.
                    client.LocalDomain = conf.Domain_AD
                    ' With SSLTSL set, MailKit's Auto option picks SSL on connect for port 465 and
                    ' STARTTLS when the server offers it on other ports. Without it, the
                    ' connection stays plain.
                    Dim secureSocket = If(conf.SSLTSL, MailKit.Security.SecureSocketOptions.Auto, MailKit.Security.SecureSocketOptions.None)
                    ' Int truncates the configured port. A non-numeric value throws here, which
                    ' the inner Catch logs, and no mail is sent.
                    client.Connect(conf.SmtpServer, Int(conf.SmtpPort), secureSocket)
                    ' Authentication is skipped entirely when no SMTP user is configured.
                    ' SmtpPassword is stored encrypted and only decrypted here with the derived
                    ' key.
                    If Not String.IsNullOrEmpty(conf.SmtpUser) Then
                        Dim smtpPassword As String = (New AES_Encryptor).AES_Decrypt(conf.SmtpPassword, keyBase)
                        client.Authenticate(conf.SmtpUser, smtpPassword)
                    End If
                    client.Send(message)

                    ' The INFORMATION entry is written only after Send returns without an
                    ' exception, so it marks a successful hand-off to the server.
                    Logger.Log(Logger.ErrorLevel.INFORMATION, TextResources.GetText33() + destination, 0)
                Catch ex As Exception
                    ' Connect, authenticate and send failures end here. They are written to the
                    ' console with a timestamp and logged as CRITICAL.
                    Console.WriteLine(Now & TextResources.GetText34() & ex.Message)
                    Logger.Log(Logger.ErrorLevel.CRITICAL, TextResources.GetText35() & ex.Message, 0)
                Finally
                    ' Sends QUIT only if a connection was actually opened. The Using block then
                    ' disposes the client whether or not the send worked.
                    If client.IsConnected Then client.Disconnect(True)
                End Try
            End Using

        Catch ex As Exception
            ' Catches failures before the SMTP stage, such as key derivation, database
            ' configuration or message building.
            Logger.Log(Logger.ErrorLevel.CRITICAL, TextResources.GetText36() & ex.Message, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Swaps in one direction only, chosen by what the input contains. With A standing for
    ''' GetText37 and B for GetText38: "xAy" becomes "xBy" and "xBy" becomes "xAy". "xAyB" becomes
    ''' "xByB", because when A is present B is left untouched. The argument is late-bound Object,
    ''' and the result is its text form.
    ''' </summary>
    Function Rombo(ByVal var) As String
        If var.ToString.Contains(TextResources.GetText37()) Then
            var = var.ToString.Replace(TextResources.GetText37(), TextResources.GetText38())
        Else
            var = var.ToString.Replace(TextResources.GetText38(), TextResources.GetText37())
        End If
        Return var
    End Function
    ''' <summary>
    ''' Splits the text on the letter o and returns piece (numero + 2) / 2. The Double index is
    ''' converted with banker's rounding: 0 gives 1, 1 gives 2 (from 1.5), 2 gives 2, 3 gives 2 (2.5
    ''' rounds to even), 4 gives 3, and 9 gives 6 (from 5.5). For example, "fooxbar" splits into
    ''' "f", "" and "xbar", and numero 1 returns "xbar". Too few pieces throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Function cerchio(ByVal var, ByVal numero) As String
        Dim app = var.ToString.Split("o")
        Dim dk As Integer = numero + 2
        Return app(dk / 2)
    End Function
    ''' <summary>
    ''' Builds var1, optional parts, and a trailing separator, with S standing for GetText39. With
    ''' distinct a, b and c the result is aSbScS. With var3 equal to var1 (a, b, a) it is aSaS,
    ''' because var2 is skipped. With all three equal it is a followed by GetText40 and S. The
    ''' second half of the And condition repeats the first, so only var2 = var1 decides that branch.
    ''' </summary>
    Function linea(ByVal var1, ByVal var2, ByVal var3) As String
        Dim singletwo As String = var1
        If var3 <> var1 Then singletwo = singletwo + TextResources.GetText39() + var2
        If var2 = var1 And var1 = var2 Then
            singletwo += TextResources.GetText40()
        Else
            singletwo = singletwo + TextResources.GetText39() + var3
        End If
        Return singletwo + TextResources.GetText39()
    End Function
    ''' <summary>
    ''' Applies Rombo, then walks the text by 1-based position. Odd positions get their character
    ''' code raised by 1, and even positions get it lowered by 1. A shifted code of 58 on an odd
    ''' position becomes GetText9, and a shifted code of 47 on an even position becomes GetText38,
    ''' instead of the plain character. Ignoring the Rombo swap, "ab" becomes "ba": position 1 turns
    ''' 97 into 98 and position 2 turns 98 into 97. Empty input returns the GetText0 start value.
    ''' </summary>
    Function decypher(ByVal to_cypher As String) As String
        to_cypher = Rombo(to_cypher)
        Dim ok = TextResources.GetText0()
        For i = 1 To Len(to_cypher)
            If Int(i / 2) = i / 2 Then
                If Asc(Mid(to_cypher, i, 1)) - 1 = 47 Then
                    ok = ok + TextResources.GetText38()
                Else
                    ok = ok + Chr(Asc(Mid(to_cypher, i, 1)) - 1)
                End If
            Else
                If Asc(Mid(to_cypher, i, 1)) + 1 = 58 Then
                    ok = ok + TextResources.GetText9()
                Else
                    ok = ok + Chr(Asc(Mid(to_cypher, i, 1)) + 1)
                End If
            End If
        Next
        decypher = ok
    End Function
    ''' <summary>
    ''' Collects the change data behind the print report and returns one ReportSoftware entry per
    ''' monitored software. Along the way it writes per-software tab variables, dashboard rows and
    ''' progress values. It returns Nothing without touching the tab variables when the status entry
    ''' checked below exists. It relies on the db field already being assigned; docToPDF_PrintReport
    ''' does that before calling it.
    ''' </summary>
    Function elabora_report(ByVal print_option As Integer) As List(Of ITAssetTool.DataType.ReportSoftware)
        Dim cic = New List(Of ITAssetTool.DataType.ReportSoftware)
        Dim changes = New List(Of ITAssetTool.DataType.ReportSoftware)
        ' filtro starts from GetText41. Exclusions are only appended when that start value differs
        ' from GetText0.
        Dim filtro = TextResources.GetText41()
        If filtro <> TextResources.GetText0() Then

            Dim exc = db.GetExclusion(TextResources.GetText42())
            Dim ind = 0
            For Each e In exc
                ' The first exclusion is joined with GetText43 and later ones with GetText45, each
                ' followed by GetText44. For two exclusions X and Y, filtro grows by GetText43 X
                ' GetText44 GetText45 Y GetText44, and then the closing GetText46 below.
                If ind = 0 Then

                    filtro += TextResources.GetText43() + e.Filter + TextResources.GetText44()

                Else
                    filtro += TextResources.GetText45() + e.Filter + TextResources.GetText44()
                End If
                ind += 1
            Next
            ' The closing GetText46 is only added when at least one exclusion was appended, so an
            ' empty exclusion list leaves filtro at its start value.
            If exc.Count > 0 Then filtro += TextResources.GetText46()
        End If
        ' If the GetText48/GetText49 status entry already exists, the whole run is skipped and
        ' Nothing is returned. docToPDF_PrintReport then renders nothing because it checks for
        ' Nothing.
        If db.GetTabVar(TextResources.GetText47(), TextResources.GetText48(), TextResources.GetText49(), Nothing, TextResources.GetText0()).Count > 0 Then
            Logger.Log(Logger.ErrorLevel.INFORMATION, TextResources.GetText50(), 0)
            Console.WriteLine(Now & TextResources.GetText51())
            Return Nothing
        End If
        Dim allDashboard = New List(Of ITAssetTool.DataType.DASHBOARD)
        ' This connection is passed to every GetChanges call in the loop and is closed only after
        ' the loop ends.
        Dim ConPC = db.GetDBMemoryBackupConnection()

        ' Prepare_Report is called before the filter variables below are read.
        db.Prepare_Report()
        Dim filterpcvar = db.GetTabVar(TextResources.GetText47(), TextResources.GetText52(), Nothing, Nothing, TextResources.GetText0())
        Dim filterscvar = db.GetTabVar(TextResources.GetText47(), TextResources.GetText53(), Nothing, Nothing, TextResources.GetText0())
        Dim filteridpc = TextResources.GetText0()
        Dim ScheduleFilter = TextResources.GetText0()

        ' A schedule with a non-empty filter sets ScheduleFilter. On its own this only suppresses
        ' the UpdateNotApproved pass; it is not added to filtro.
        If ID_Schedule <> TextResources.GetText0() Then
            Dim sche = db.Getschedule(ID_Schedule)
            If sche.Count > 0 Then
                If sche(0).filter.Length > 0 Then

                    ScheduleFilter = TextResources.GetText54() & sche(0).filter

                End If
            End If
        End If

        ' Values of five characters or fewer are ignored: a length-5 value is skipped and a
        ' length-6 value is used. When used, it replaces any schedule filter and is appended to
        ' the software filter after GetText55.
        If filterscvar.Count > 0 AndAlso filterscvar(0).Value.Length > 5 Then
            ScheduleFilter = TextResources.GetText54() & filterscvar(0).Value
            filtro += TextResources.GetText55() + ScheduleFilter
        End If

        ' The same five-character rule applies to the computer filter. Without it, filteridpc
        ' stays at GetText0.
        If filterpcvar.Count > 0 AndAlso filterpcvar(0).Value.Length > 5 Then
            filteridpc = filterpcvar(0).Value
        End If
        Dim listcomputers As ITAssetTool.DataType.Computer()
        ' listcomputers limits both the not-approved reset below and every GetChanges call to the
        ' filtered computers.
        listcomputers = db.GetComputer(filteridpc, False)

        For Each pc In listcomputers
            ' ScheduleFilter is fixed before this loop, so either every listed computer is reset
            ' through UpdateNotApproved or none is.
            If ScheduleFilter.Length = 0 Then
                db.UpdateNotApproved(pc.Serial, 0)
            End If
        Next
        Dim cntovar = db.GetTabVar(TextResources.GetText47(), TextResources.GetText56(), Nothing, Nothing, TextResources.GetText0())
        Dim allsoftware As ITAssetTool.DataType.Software()
        ' The GetText56 variable selects the mode for the whole run. When true, software is
        ' fetched with GetSoftware and keyed by Id_Software; otherwise GetSoftwareT is used and
        ' entries are keyed by NomeSoftware. The same choice is repeated before every database
        ' write below.
        If cntovar.Count > 0 AndAlso cntovar(0).Value Then
            allsoftware = db.GetSoftware(filtro, Nothing, Nothing, False)
        Else


            allsoftware = db.GetSoftwareT(filtro, Nothing, Nothing, False)
        End If
        ' Declared as String, so the assignment stores the text "0" until the loop sets a real
        ' key.
        Dim software_id As String = 0
        ' Empties the four tab variable groups that the loop refills, so they hold only this run's
        ' results.
        db.ClearTabVar(TextResources.GetText57())
        db.ClearTabVar(TextResources.GetText58())
        db.ClearTabVar(TextResources.GetText59())
        db.ClearTabVar(TextResources.GetText60())
        filtro = TextResources.GetText61()
        ' A progress row starting at 0 is created only when no tab variable matches the GetText61
        ' condition. The loop later updates it through UpdateTabVar.
        If db.AlreadyExist(TableList.Tab_Var, filtro, Nothing, Nothing) = 0 Then

            db.AddTabVar(TextResources.GetText47(), TextResources.GetText62(), 0)
        End If
        Logger.Log(Logger.ErrorLevel.INFORMATION, TextResources.GetText63(), 0)
        Dim processed = 0
        db.UpdateTabVar(TextResources.GetText47(), TextResources.GetText48(), TextResources.GetText64(), TextResources.GetText0())
        ' compareValue(0).Value picks between short recording, where only software with new or
        ' removed installs is written, and full recording. It is read inside the loop without a
        ' count check, so at least one row is expected.
        Dim compareValue = db.GetTabVar(TextResources.GetText47(), TextResources.GetText65(), Nothing, Nothing, TextResources.GetText0())
        For Each Element In allsoftware

            ' The stop request is checked before each software. Exit For still runs the cleanup
            ' after the loop and returns the entries collected so far.
            If db.GetTabVar(TextResources.GetText47(), TextResources.GetText48(), TextResources.GetText66(), Nothing, TextResources.GetText0()).Count > 0 Then
                Console.WriteLine(Now & TextResources.GetText67())
                Logger.Log(Logger.ErrorLevel.INFORMATION, TextResources.GetText68(), 0)
                db.RemoveTabVar(TextResources.GetText47(), TextResources.GetText48(), TextResources.GetText69())
                Exit For
            End If

            If cntovar.Count > 0 AndAlso cntovar(0).Value Then
                ' software_id is the key handed to GetChanges, so its meaning follows the
                ' GetText56 mode.
                software_id = Element.Id_Software
            Else

                software_id = Element.NomeSoftware
            End If

            ' Unmonitored software, and Nothing entries, only advance the progress counter.
            If Element IsNot Nothing AndAlso Element.Monitor Then
                changes = Nothing


                If cntovar.Count > 0 AndAlso cntovar(0).Value Then


                    ' Fetches up to 99999 change entries for this one software over listcomputers
                    ' through the shared backup connection. GetChangesT is the name-keyed
                    ' counterpart.
                    changes = db.GetChanges(ConPC, True, 99999, TextResources.GetText0(), listcomputers, software_id)
                Else

                    changes = db.GetChangesT(ConPC, True, 99999, TextResources.GetText0(), listcomputers, software_id)
                End If

                For Each changeSoftware In changes
                    'Popolate Can be an handicap
                    'This is the shortest report
                    If compareValue(0).Value Then
                        ' Short mode: the software is recorded only when the late-bound GetText70
                        ' property of the new or removed list is greater than zero.
                        If CallByName(changeSoftware.NewInstall, TextResources.GetText70(), CallType.Get) > 0 Or CallByName(changeSoftware.Removed, TextResources.GetText70(), CallType.Get) > 0 Then
                            'Important CIC = Currently install Change
                            If cntovar.Count > 0 AndAlso cntovar(0).Value Then

                                ' The GetText57 entry stores three GetText71 counts joined by
                                ' GetText72. For 3 current, 1 new and 0 removed installs the value
                                ' is 3, separator, 1, separator, 0.
                                db.AddTabVar(TextResources.GetText57(), changeSoftware.Id_Software, CallByName(changeSoftware.CurrentlyInstall, TextResources.GetText71(), CallType.Get) & TextResources.GetText72() & CallByName(changeSoftware.NewInstall, TextResources.GetText71(), CallType.Get) & TextResources.GetText72() & CallByName(changeSoftware.Removed, TextResources.GetText71(), CallType.Get))
                            Else

                                db.AddTabVar(TextResources.GetText57(), changeSoftware.NomeSoftware, CallByName(changeSoftware.CurrentlyInstall, TextResources.GetText71(), CallType.Get) & TextResources.GetText72() & CallByName(changeSoftware.NewInstall, TextResources.GetText71(), CallType.Get) & TextResources.GetText72() & CallByName(changeSoftware.Removed, TextResources.GetText71(), CallType.Get))
                            End If
                            ' The GetText58 entry lists each current install's GetText73 property,
                            ' every item prefixed by GetText72. For items p1 and p2 the value is
                            ' GetText0, S, p1, S, p2, so it always starts with the separator.
                            If CallByName(changeSoftware.CurrentlyInstall, TextResources.GetText71(), CallType.Get) > 0 Then
                                Dim cin = TextResources.GetText0()
                                For Each c In changeSoftware.CurrentlyInstall


                                    cin = cin & TextResources.GetText72() & CallByName(c, TextResources.GetText73(), CallType.Get)

                                Next
                                If cntovar.Count > 0 AndAlso cntovar(0).Value Then
                                    db.AddTabVar(TextResources.GetText58(), changeSoftware.Id_Software, cin)
                                Else
                                    db.AddTabVar(TextResources.GetText58(), changeSoftware.NomeSoftware, cin)
                                End If

                            End If

                            ' New installs are written to GetText59 in the same separator-prefixed
                            ' form, only when the list's count is above zero.
                            If CallByName(changeSoftware.NewInstall, TextResources.GetText71(), CallType.Get) > 0 Then
                                Dim nin = TextResources.GetText0()
                                For Each n In changeSoftware.NewInstall


                                    nin = nin & TextResources.GetText72() & CallByName(n, TextResources.GetText73(), CallType.Get)

                                Next
                                If cntovar.Count > 0 AndAlso cntovar(0).Value Then
                                    db.AddTabVar(TextResources.GetText59(), changeSoftware.Id_Software, nin)
                                Else
                                    db.AddTabVar(TextResources.GetText59(), changeSoftware.NomeSoftware, nin)
                                End If

                            End If
                            ' Removed installs are written to GetText60 in the same form, again
                            ' only when the count is above zero.
                            If CallByName(changeSoftware.Removed, TextResources.GetText71(), CallType.Get) > 0 Then
                                Dim [rem] = TextResources.GetText0()
                                For Each r In changeSoftware.Removed


                                    [rem] = [rem] & TextResources.GetText72() & CallByName(r, TextResources.GetText73(), CallType.Get)

                                Next

                                If cntovar.Count > 0 AndAlso cntovar(0).Value Then
                                    db.AddTabVar(TextResources.GetText60(), changeSoftware.Id_Software, [rem])
                                Else
                                    db.AddTabVar(TextResources.GetText60(), changeSoftware.NomeSoftware, [rem])
                                End If
                            End If

                        End If
                    Else
                        'Important CIC = Currently install Change
                        If cntovar.Count > 0 AndAlso cntovar(0).Value Then
                            ' Full mode writes the GetText57 counts entry for every monitored
                            ' software, including ones with no changes.
                            db.AddTabVar(TextResources.GetText57(), changeSoftware.Id_Software, CallByName(changeSoftware.CurrentlyInstall, TextResources.GetText71(), CallType.Get) & TextResources.GetText72() & CallByName(changeSoftware.NewInstall, TextResources.GetText71(), CallType.Get) & TextResources.GetText72() & CallByName(changeSoftware.Removed, TextResources.GetText71(), CallType.Get))
                        Else

                            db.AddTabVar(TextResources.GetText57(), changeSoftware.NomeSoftware, CallByName(changeSoftware.CurrentlyInstall, TextResources.GetText71(), CallType.Get) & TextResources.GetText72() & CallByName(changeSoftware.NewInstall, TextResources.GetText71(), CallType.Get) & TextResources.GetText72() & CallByName(changeSoftware.Removed, TextResources.GetText71(), CallType.Get))
                        End If
                        ' Current installs are still written only when their count is above zero,
                        ' the same as in short mode.
                        If CallByName(changeSoftware.CurrentlyInstall, TextResources.GetText71(), CallType.Get) > 0 Then
                            Dim cin = TextResources.GetText0()
                            For Each c In changeSoftware.CurrentlyInstall

                                cin = cin & TextResources.GetText72() & CallByName(c, TextResources.GetText73(), CallType.Get)

                            Next
                            If cntovar.Count > 0 AndAlso cntovar(0).Value Then
                                db.AddTabVar(TextResources.GetText58(), changeSoftware.Id_Software, cin)
                            Else
                                db.AddTabVar(TextResources.GetText58(), changeSoftware.NomeSoftware, cin)
                            End If

                        End If

                        ' This check uses >= 0 rather than > 0. With zero items, an entry holding
                        ' just the GetText0 start value is still written, as long as the property
                        ' returns a non-negative number.
                        If CallByName(changeSoftware.NewInstall, TextResources.GetText71(), CallType.Get) >= 0 Then

                            Dim nin = TextResources.GetText0()
                            For Each c In changeSoftware.NewInstall

                                nin = nin & TextResources.GetText72() & CallByName(c, TextResources.GetText73(), CallType.Get)

                            Next
                            If cntovar.Count > 0 AndAlso cntovar(0).Value Then
                                db.AddTabVar(TextResources.GetText59(), changeSoftware.Id_Software, nin)
                            Else
                                db.AddTabVar(TextResources.GetText59(), changeSoftware.NomeSoftware, nin)
                            End If

                        End If
                        ' Same >= 0 rule for removals: GetText60 gets an entry even when nothing
                        ' was removed.
                        If CallByName(changeSoftware.Removed, TextResources.GetText71(), CallType.Get) >= 0 Then
                            Dim [rem] = TextResources.GetText0()
                            For Each c In changeSoftware.Removed

                                [rem] = [rem] & TextResources.GetText72() & CallByName(c, TextResources.GetText73(), CallType.Get)

                            Next
                            If cntovar.Count > 0 AndAlso cntovar(0).Value Then
                                db.AddTabVar(TextResources.GetText60(), changeSoftware.Id_Software, [rem])
                            Else
                                db.AddTabVar(TextResources.GetText60(), changeSoftware.NomeSoftware, [rem])
                            End If

                        End If

                    End If
                    ' This Add sits outside the short-mode check. In short mode a monitored
                    ' software therefore still lands in the returned list even when no tab entries
                    ' were written for it.
                    cic.Add(changes(0)) 'Always One
                    ' With destinatario set, dashboard rows are made for both new and removed
                    ' installs. Otherwise print_option 0 makes rows for new installs only, and any
                    ' other value, including 2, makes rows for removals only.
                    If destinatario.Length > 0 Then
                        For Each c2 In changes(0).NewInstall

                            ' Each dashboard row carries the GetText74 property of the install
                            ' item, the software id, the GetText75 marker and the current epoch
                            ' time. These rows are stored only after the loop.
                            Dim dash = New ITAssetTool.DataType.DASHBOARD(CallByName(c2, TextResources.GetText74(), CallType.Get), changes(0).Id_Software, TextResources.GetText75(), ManagementDate.DateTimeToEpoch(Now))
                            allDashboard.Add(dash)
                        Next
                        For Each c1 In changes(0).Removed

                            ' Removal rows use the GetText76 property and the GetText10 marker
                            ' instead.
                            Dim dash = New ITAssetTool.DataType.DASHBOARD(CallByName(c1, TextResources.GetText76(), CallType.Get), changes(0).Id_Software, TextResources.GetText10(), ManagementDate.DateTimeToEpoch(Now))
                            allDashboard.Add(dash)
                        Next
                    Else
                        If print_option = 0 Then
                            For Each c2 In changes(0).NewInstall
                                Dim dash = New ITAssetTool.DataType.DASHBOARD(CallByName(c2, TextResources.GetText74(), CallType.Get), changes(0).Id_Software, TextResources.GetText75(), ManagementDate.DateTimeToEpoch(Now))

                                allDashboard.Add(dash)
                            Next
                        Else
                            For Each c1 In changes(0).Removed


                                Dim dash = New ITAssetTool.DataType.DASHBOARD(CallByName(c1, TextResources.GetText76(), CallType.Get), changes(0).Id_Software, TextResources.GetText10(), ManagementDate.DateTimeToEpoch(Now))

                                allDashboard.Add(dash)
                            Next

                        End If


                    End If
                Next
            End If

            ' The console and log line show the zero-based position against Count - 1. With four
            ' items it reads 0 up to 3 of 3.
            Console.WriteLine(Now & TextResources.GetText77() & processed & TextResources.GetText78() & allsoftware.Count - 1)
            Logger.Log(Logger.ErrorLevel.LOW, TextResources.GetText79() & processed & TextResources.GetText78() & allsoftware.Count - 1, 0)
            processed += 1

            ' Progress is stored as a floored percentage after each software. With 3 items it goes
            ' 33, 66, 100; with 4 items it goes 25, 50, 75, 100.
            db.UpdateTabVar(TextResources.GetText47(), TextResources.GetText62(), Int(processed / allsoftware.Count * 100), TextResources.GetText0())
        Next

        ' The backup connection is closed before the collected dashboard rows are written in one
        ' AddDashboardIfNotExists call.
        db.CloseConnection(ConPC)
        db.AddDashboardIfNotExists(allDashboard)
        ' Waits 15 seconds before the status entry and filter variables are removed. The entry
        ' checked at the start of this method therefore stays visible that long after the
        ' dashboards are written.
        System.Threading.Thread.Sleep(15000)
        ' Removing this entry is what lets the check at the start of a later run pass. The two
        ' filter variables are cleared too, so they apply to one run only.
        db.RemoveTabVar(TextResources.GetText47(), TextResources.GetText48(), TextResources.GetText49())
        db.RemoveTabVar(TextResources.GetText47(), TextResources.GetText53(), TextResources.GetText0())
        db.RemoveTabVar(TextResources.GetText47(), TextResources.GetText52(), TextResources.GetText0())

        Console.WriteLine(Now & TextResources.GetText80())
        Logger.Log(Logger.ErrorLevel.INFORMATION, TextResources.GetText81(), 0)

        Return cic

    End Function
    ''' <summary>
    ''' Builds the install, removal or current-install report chosen by print_option (0, 1 or 2)
    ''' from elabora_report's result. Each monitored software gets a block: a heading row, a data
    ''' row with counts, and a nested table of computers with user, maker, model, optional version
    ''' and approval state. The file is mailed only when at least one computer row was written and
    ''' destination is at least five characters long. print_option arrives as String and is
    ''' converted implicitly wherever it is compared with a number.
    ''' </summary>
    Sub docToPDF_PrintReport(destination As String, print_option As String)
        Dim document1 = New Document
        ' Assigns the shared db field before elabora_report runs, because that method reads it
        ' without setting it.
        Dim conf = DatabasePassword.GetInstance().GetConfig()
        If conf.MSSqlIstance.ToString.Length > 0 AndAlso conf.SQLUser.Length > 0 Then
            db = Database.GetInstance(True, conf)
        Else
            db = Database.GetInstance(False, conf)
        End If
        conf = db.GetConfig(False)

        Dim tabvar = db.GetTabVar(TextResources.GetText47(), TextResources.GetText56(), Nothing, Nothing, TextResources.GetText0())
        Dim storeNomeSFT As Boolean
        ' storeNomeSFT reads the same GetText56 variable as elabora_report's mode switch. A
        ' missing variable leaves it False, which selects the name-keyed layout.
        If tabvar.Count > 0 Then storeNomeSFT = tabvar(0).Value
        ' wroteRows becomes True only when a computer row is written. It is the gate for sending the
        ' mail at the end.
        Dim wroteRows = False
        Dim num = ProcessCount(TextResources.GetText82())
        ' When ProcessCount reports more than one GetText82 process, the status entry is removed
        ' and nothing is built.
        If num > 1 Then

            ConsoleLog(Now & TextResources.GetText83())
            Logger.Log(Logger.ErrorLevel.INFORMATION, TextResources.GetText84(), 0)
            db.RemoveTabVar(TextResources.GetText47(), TextResources.GetText48(), TextResources.GetText49())
            Exit Sub
        End If
        ' Fills the tab variables and dashboards even when destination is the sentinel below. In
        ' that case only the PDF and mail steps are skipped.
        Dim changesSoftware = elabora_report(print_option)
        ' Nothing is rendered for the GetText27 sentinel, or when elabora_report returned Nothing
        ' because a run was already flagged.
        If Not destination = TextResources.GetText27() Then
            If changesSoftware IsNot Nothing Then
                Dim sec = document1.AddSection()
                sec.PageSetup.LeftMargin = 35
                sec.PageSetup.PageFormat = PageFormat.A4
                sec.PageSetup.Orientation = Orientation.Portrait
                sec.PageSetup.HorizontalPageBreak = True
                sec.PageSetup.StartingNumber = 1
                ' The 125-point top margin leaves room for the header stack of print note, logo,
                ' title and filter line.
                sec.PageSetup.TopMargin = 125
                Dim Table = sec.AddTable()
                Table.BottomPadding = 0
                Table.LeftPadding = 0
                Table.RightPadding = 0
                Table.TopPadding = 0
                Dim colum As MigraDoc.DocumentObjectModel.Tables.Column

                ' The id-keyed layout has six columns: name, vendor, version and three counts. The
                ' name-keyed layout drops the version column and has five. Cell indexes below
                ' shift by one between the two.
                If storeNomeSFT Then
                    colum = Table.AddColumn(TextResources.GetText85())
                Else
                    colum = Table.AddColumn(TextResources.GetText86())
                End If
                colum.Format.Alignment = ParagraphAlignment.Left
                colum.Format.Borders.Width = 0.5
                colum.Format.Font.Size = 8
                If storeNomeSFT Then
                    colum = Table.AddColumn(TextResources.GetText87())
                Else
                    colum = Table.AddColumn(TextResources.GetText88())
                End If
                colum.Format.Font.Size = 8
                colum.Format.Alignment = ParagraphAlignment.Left
                colum.Format.Borders.Width = 0.5
                If storeNomeSFT Then
                    colum = Table.AddColumn(TextResources.GetText89())
                    colum.Format.Font.Size = 8
                    colum.Format.Alignment = ParagraphAlignment.Left
                    colum.Format.Borders.Width = 0.5
                End If

                ' The last three columns hold the current, new and removed counts, so they are
                ' centred.
                colum = Table.AddColumn(TextResources.GetText90())
                colum.Format.Font.Size = 8
                colum.Format.Alignment = ParagraphAlignment.Center
                colum.Format.Borders.Width = 0.5
                colum = Table.AddColumn(TextResources.GetText90())
                colum.Format.Font.Size = 8
                colum.Format.Alignment = ParagraphAlignment.Center
                colum.Format.Borders.Width = 0.5
                colum = Table.AddColumn(TextResources.GetText90())
                colum.Format.Font.Size = 8
                colum.Format.Alignment = ParagraphAlignment.Center
                colum.Format.Borders.Width = 0.5

                Dim row As MigraDoc.DocumentObjectModel.Tables.Row
                ' This first row has no content yet. The loop writes the first software's heading
                ' labels into it, so there is no separate table-wide header.
                row = Table.AddRow

                row.HeadingFormat = True
                row.Format.Font.Size = 7.5
                row.Shading.Color = MigraDoc.DocumentObjectModel.Colors.LightSkyBlue 'Colore titolo
                Dim nomesoft As String
                Dim nomevendor As String
                Dim Version As String
                Dim computers As List(Of ITAssetTool.DataType.Computer)
                For Each reportSoftware As ITAssetTool.DataType.ReportSoftware In changesSoftware

                    ' Nothing values become GetText0, and text is cut to 48, 22 and 15 characters.
                    ' For example, a 60-character name keeps its first 48 characters.
                    nomesoft = If(reportSoftware.NomeSoftware IsNot Nothing, reportSoftware.NomeSoftware, TextResources.GetText0())
                    nomesoft = nomesoft.Substring(0, Math.Min(nomesoft.Length, 48))

                    nomevendor = If(reportSoftware.Vendor IsNot Nothing, reportSoftware.Vendor, TextResources.GetText0())
                    nomevendor = nomevendor.Substring(0, Math.Min(nomevendor.Length, 22))

                    Version = If(reportSoftware.VersioneSoftware IsNot Nothing, reportSoftware.VersioneSoftware, TextResources.GetText0())
                    Version = Version.Substring(0, Math.Min(Version.Length, 15))
                    ' 0 lists computers with new installs, 1 those with removals, and 2 those with
                    ' the software currently installed. Any other value leaves the list empty, and
                    ' the software is skipped.
                    computers = New List(Of ITAssetTool.DataType.Computer)
                    If print_option = 0 Then
                        computers = reportSoftware.GetInstallListPC()
                    End If
                    If print_option = 1 Then

                        computers = reportSoftware.GetRemovedListPC()
                    End If

                    If print_option = 2 Then
                        computers = reportSoftware.GetCurrentlyInstallListPC()
                    End If

                    ' Software with no computers for the chosen option produces no rows at all.
                    If computers.Count > 0 Then
                        row.Format.Font.Size = 8

                        ' Labels go into the current row, which is either the initial empty row or
                        ' the empty row left at the end of the previous block.
                        row.Cells(0).AddParagraph().AddFormattedText(TextResources.GetText91(), TextFormat.Bold) 'Nome software
                        row.Cells(1).AddParagraph().AddFormattedText(TextResources.GetText92(), TextFormat.Bold) 'Vendor

                        If storeNomeSFT Then

                            row.Cells(2).AddParagraph().AddFormattedText(TextResources.GetText93(), TextFormat.Bold) 'Version
                            row.Cells(3).AddParagraph().AddFormattedText(TextResources.GetText94(), TextFormat.Bold) 'Present
                            row.Cells(4).AddParagraph().AddFormattedText(TextResources.GetText8(), TextFormat.Bold) 'New
                            row.Cells(5).AddParagraph().AddFormattedText(TextResources.GetText10(), TextFormat.Bold)
                        Else

                            row.Cells(2).AddParagraph().AddFormattedText(TextResources.GetText94(), TextFormat.Bold) 'Present
                            row.Cells(3).AddParagraph().AddFormattedText(TextResources.GetText8(), TextFormat.Bold) 'New
                            row.Cells(4).AddParagraph().AddFormattedText(TextResources.GetText10(), TextFormat.Bold)

                        End If

                        ' HeadingFormat marks the row as a MigraDoc heading row. KeepWith 1 keeps
                        ' it on the same page as the data row that follows.
                        row.HeadingFormat = True
                        row.KeepWith = 1
                        row.Shading.Color = MigraDoc.DocumentObjectModel.Colors.SkyBlue 'Colore titolo
                        row = Table.AddRow

                        row.Shading.Color = MigraDoc.DocumentObjectModel.Colors.White
                        row.Cells(0).AddParagraph().AddFormattedText(nomesoft, TextFormat.NotBold)
                        row.Cells(1).AddParagraph().AddFormattedText(nomevendor, TextFormat.NotBold)
                        If storeNomeSFT Then
                            row.Cells(2).AddParagraph().AddFormattedText(Version, TextFormat.NotBold)
                            ' Counts are read late-bound through the GetText70 property and shown
                            ' as text.
                            row.Cells(3).AddParagraph().AddFormattedText(CallByName(reportSoftware.CurrentlyInstall, TextResources.GetText70(), CallType.Get).ToString, TextFormat.NotBold)
                            row.Cells(4).AddParagraph().AddFormattedText(CallByName(reportSoftware.NewInstall, TextResources.GetText70(), CallType.Get).ToString, TextFormat.NotBold)
                            row.Cells(5).AddParagraph().AddFormattedText(CallByName(reportSoftware.Removed, TextResources.GetText70(), CallType.Get).ToString, TextFormat.NotBold)
                        Else

                            ' In the name-keyed layout the current count uses GetText70, while the
                            ' new and removed counts use GetText71.
                            row.Cells(2).AddParagraph().AddFormattedText(CallByName(reportSoftware.CurrentlyInstall, TextResources.GetText70(), CallType.Get).ToString, TextFormat.NotBold)
                            row.Cells(3).AddParagraph().AddFormattedText(CallByName(reportSoftware.NewInstall, TextResources.GetText71(), CallType.Get).ToString, TextFormat.NotBold)
                            row.Cells(4).AddParagraph().AddFormattedText(CallByName(reportSoftware.Removed, TextResources.GetText71(), CallType.Get).ToString, TextFormat.NotBold)
                        End If


                        'Si implementa una Sub tabella, dove ci saranno le PC DB
                        Dim tablePC As New MigraDoc.DocumentObjectModel.Tables.Table
                        ' The nested table is built separately and later placed in the first cell
                        ' of an outer row.
                        tablePC.BottomPadding = 0
                        tablePC.LeftPadding = 0
                        tablePC.RightPadding = 0
                        tablePC.TopPadding = 0
                        ' The computer table has five columns in the id-keyed layout and six in
                        ' the name-keyed one, where a version column comes before approval.
                        colum = tablePC.AddColumn(TextResources.GetText87())
                        colum.Format.LeftIndent = 10
                        colum.Format.Alignment = ParagraphAlignment.Left
                        colum.Format.Borders.Width = 0.5
                        colum.Format.Font.Size = 8


                        colum = tablePC.AddColumn(TextResources.GetText95())
                        colum.Format.Font.Size = 8
                        colum.Format.Alignment = ParagraphAlignment.Left
                        colum.Format.Borders.Width = 0.5
                        colum = tablePC.AddColumn(TextResources.GetText89())
                        colum.Format.Font.Size = 8
                        colum.Format.Alignment = ParagraphAlignment.Left
                        colum.Format.Borders.Width = 0.5
                        colum = tablePC.AddColumn(TextResources.GetText87())
                        colum.Format.Font.Size = 8
                        colum.Format.Alignment = ParagraphAlignment.Center
                        colum.Format.Borders.Width = 0.5
                        If storeNomeSFT = False Then
                            colum = tablePC.AddColumn(TextResources.GetText96())
                            colum.Format.Font.Size = 8
                            colum.Format.Alignment = ParagraphAlignment.Left
                            colum.Format.Borders.Width = 0.5
                        End If
                        colum = tablePC.AddColumn(TextResources.GetText90())
                        colum.Format.Font.Size = 8
                        colum.Format.Alignment = ParagraphAlignment.Center
                        colum.Format.Borders.Width = 0.5

                        Dim rowpc As MigraDoc.DocumentObjectModel.Tables.Row
                        rowpc = tablePC.AddRow
                        rowpc.Format.Font.Size = 8
                        rowpc.Cells(0).AddParagraph().AddFormattedText(TextResources.GetText97(), TextFormat.Bold)
                        rowpc.Cells(1).AddParagraph().AddFormattedText(TextResources.GetText98(), TextFormat.Bold)
                        rowpc.Cells(2).AddParagraph().AddFormattedText(TextResources.GetText99(), TextFormat.Bold)
                        rowpc.Cells(3).AddParagraph().AddFormattedText(TextResources.GetText100(), TextFormat.Bold)
                        If storeNomeSFT Then
                            rowpc.Cells(4).AddParagraph().AddFormattedText(TextResources.GetText101(), TextFormat.Bold)
                        Else
                            rowpc.Cells(4).AddParagraph().AddFormattedText(TextResources.GetText93(), TextFormat.Bold)
                            rowpc.Cells(5).AddParagraph().AddFormattedText(TextResources.GetText101(), TextFormat.Bold)
                        End If

                        ' One row per listed computer.
                        For Each pcs In computers
                            ' Any computer row means the report has content, which allows the mail
                            ' at the end.
                            wroteRows = True
                            rowpc = tablePC.AddRow
                            Dim pcname As String
                            pcname = pcs.ComputerName
                            ' Names are cut to 20 characters, users to 30, makers to 20 and models
                            ' to 25. A missing last user becomes GetText0.
                            If pcname.Length > 20 Then
                                pcname = pcname.Substring(0, 20)
                            End If
                            Dim UserName = db.Get_Last_User_Used_a_Computer(pcs.Id)
                            Dim uName = If(UserName IsNot Nothing, UserName, TextResources.GetText0())
                            uName = uName.Substring(0, Math.Min(uName.Length, 30))
                            Dim produttore = pcs.Manufacturer
                            If produttore.Length > 20 Then produttore = pcs.Manufacturer.Substring(0, 20)
                            Dim modello = pcs.Model
                            If modello.Length > 25 Then modello = modello.Substring(0, 25)
                            ' In the name-keyed layout each computer shows the latest installed
                            ' version found by name. This overwrites Version, which is safe here
                            ' because the software row was already filled.
                            If Not storeNomeSFT Then
                                Dim vrs = db.GetLatestVersionInstalledT(reportSoftware.NomeSoftware, pcs.Id)
                                Dim ver = If(vrs IsNot Nothing, vrs.ToString, TextResources.GetText0())
                                Version = ver
                                If ver.Length > 25 Then Version = ver.Substring(0, 25)

                            End If
                            Dim id = pcs.Id
                            ' The approval condition is GetText102, the computer id, GetText103
                            ' and the software id.
                            Dim condition = TextResources.GetText102() & id & TextResources.GetText103() & reportSoftware.Id_Software
                            ' The configuration is reread and db reassigned for every computer row
                            ' before the approval count.
                            conf = DatabasePassword.GetInstance().GetConfig()
                            If conf.MSSqlIstance.ToString.Length > 0 AndAlso conf.SQLUser.Length > 0 Then
                                db = Database.GetInstance(True, conf)
                            Else
                                db = Database.GetInstance(False, conf)
                            End If
                            Dim ap = db.GetCount(TextResources.GetText104(), condition)
                            ' A count of zero shows GetText105; any matching row shows GetText106.
                            If ap = 0 Then
                                ap = TextResources.GetText105()
                            Else
                                ap = TextResources.GetText106()
                            End If
                            Dim Approved As String = ap
                            rowpc.Cells(0).AddParagraph().AddFormattedText(pcname, TextFormat.NotBold)
                            rowpc.Cells(1).AddParagraph().AddFormattedText(uName, TextFormat.NotBold)
                            rowpc.Cells(2).AddParagraph().AddFormattedText(produttore, TextFormat.NotBold)
                            rowpc.Cells(3).AddParagraph().AddFormattedText(modello, TextFormat.NotBold)
                            If storeNomeSFT Then
                                rowpc.Cells(4).AddParagraph().AddFormattedText(Approved, TextFormat.NotBold)
                            Else
                                rowpc.Cells(4).AddParagraph().AddFormattedText(Version, TextFormat.NotBold)
                                rowpc.Cells(5).AddParagraph().AddFormattedText(Approved, TextFormat.NotBold)
                            End If

                        Next
                        ' The finished computer table is placed in the first cell of a new outer
                        ' row.
                        row = Table.AddRow
                        row.Cells(0).Elements.Add(tablePC)

                        ' An empty, borderless spacer row separates blocks.
                        row = Table.AddRow
                        row.Cells(0).AddParagraph().AddFormattedText(TextResources.GetText0(), TextFormat.NotBold)
                        row.Format.Borders.Width = 0
                        ' This fresh row becomes the heading row of the next block. After the last
                        ' block it stays in the table empty.
                        row = Table.AddRow
                        row.Format.Borders.Width = 0.5

                    End If


                Next

                Dim footer = New Paragraph
                footer.Format.Font.Size = 7
                footer.Format.Alignment = ParagraphAlignment.Right
                footer.AddText(TextResources.GetText107())
                footer.AddPageField()
                footer.AddText(TextResources.GetText108())
                ' AddPageField and AddNumPagesField are filled in by MigraDoc at render time,
                ' giving page N of total.
                footer.AddNumPagesField()
                sec.Footers.Primary.Add(footer)

                ' Add an image to the document
                Dim para = New Paragraph

                para.Format.Alignment = ParagraphAlignment.Left
                ' The image path is the program directory followed by the logo file name. A
                ' missing file fails when the document is rendered.
                Dim image = para.AddImage(AppDomain.CurrentDomain.BaseDirectory & logo)
                image.Width = MigraDoc.DocumentObjectModel.Unit.FromMillimeter(40)

                Dim title1 = New Paragraph
                title1.Format.Alignment = ParagraphAlignment.Center
                title1.Format.Font.Size = 12
                ' The title follows print_option, and values other than 0, 1 or 2 leave it empty.
                If print_option = 0 Then title1.AddFormattedText(TextResources.GetText109(), TextFormat.Bold)
                If print_option = 1 Then title1.AddFormattedText(TextResources.GetText110(), TextFormat.Bold)
                If print_option = 2 Then title1.AddFormattedText(TextResources.GetText111(), TextFormat.Bold)

                'Note stampa
                Dim noteStampa = New Paragraph
                noteStampa.Format.Alignment = ParagraphAlignment.Right
                noteStampa.Format.Font.Size = 7
                noteStampa.AddFormattedText(TextResources.GetText112() + Now.Date)

                Dim filtroPrint = New Paragraph
                filtroPrint.Format.Alignment = ParagraphAlignment.Left

                Dim filter = TextResources.GetText0()
                ' Starts from Reportsoftware. When ReportPCsoftware is set and Reportsoftware is
                ' not empty, GetText113 and ReportPCsoftware are appended to it. When
                ' Reportsoftware is empty, it is ReportPCsoftware alone.
                filter = Reportsoftware
                If ReportPCsoftware.Length > 0 Then
                    If filter.Length > 0 Then filter = filter + TextResources.GetText113() + ReportPCsoftware
                    If filter.Length = 0 Then filter = ReportPCsoftware

                End If
                ' Header order is print note, logo, title, then filter line.
                sec.Headers.Primary.Add(noteStampa)
                sec.Headers.Primary.Add(para)
                sec.Headers.Primary.Add(title1)
                ' The filter paragraph is always added to the header but only gets text when a
                ' filter exists.
                If filter.Length > 0 Then filtroPrint.AddFormattedText(TextResources.GetText114() + filter)
                sec.Headers.Primary.Add(filtroPrint)
                ' Create a renderer and prepare (=layout) the document
                Dim renderer = New PdfDocumentRenderer()
                renderer.Document = document1
                ' RenderDocument lays out the whole document in memory before PdfDocument can be
                ' saved.
                renderer.RenderDocument()

                ' Save the document...
                Dim rnd1Value As Single
                Randomize()

                ' Rnd returns a value in [0, 1), so 256 * Rnd() + 1 lies in [1, 257) and Int gives
                ' 1 to 256. Randomize reseeds from the timer first.
                rnd1Value = 256 * Rnd() + 1
                Dim rnd1 As Integer = Int(rnd1Value)
                ' The name is a prefix, then day, month and year without padding, GetText116,
                ' minute, second, the random number and GetText117. Day 1 of month 12 and day 11
                ' of month 2 both give 112, so the time and random parts keep names apart.
                ' Same-second names can still collide when the random numbers match.
                Dim filename = TextResources.GetText115() & Date.Today.Day & Date.Today.Month & Date.Today.Year & TextResources.GetText116() & Date.Now.Minute & Date.Now.Second & rnd1 & TextResources.GetText117()
                If print_option = 0 Then filename = TextResources.GetText118() & Date.Today.Day & Date.Today.Month & Date.Today.Year & TextResources.GetText116() & Date.Now.Minute & Date.Now.Second & rnd1 & TextResources.GetText117()
                If print_option = 1 Then filename = TextResources.GetText119() & Date.Today.Day & Date.Today.Month & Date.Today.Year & TextResources.GetText116() & Date.Now.Minute & Date.Now.Second & rnd1 & TextResources.GetText117()
                If print_option = 2 Then filename = TextResources.GetText120() & Date.Today.Day & Date.Today.Month & Date.Today.Year & TextResources.GetText116() & Date.Now.Minute & Date.Now.Second & rnd1 & TextResources.GetText117()
                ' Files go to the GetText121 location under the program directory.
                Dim Path = AppDomain.CurrentDomain.BaseDirectory & TextResources.GetText121() & filename
                renderer.PdfDocument.Save(Path)
                ' Pauses 2.5 seconds after saving before the file is attached.
                System.Threading.Thread.Sleep(2500)
                Try
                    ' Mail goes out only if a computer row was written and the address has at
                    ' least five characters, so a four-character value is skipped.
                    If wroteRows And destination.Length >= 5 Then
                        ' The Type passed to Send_Mail follows print_option and decides the
                        ' subject and body.
                        If print_option = 0 Then
                            Send_Mail(destination, Path, TextResources.GetText122())
                        End If
                        If print_option = 1 Then
                            Send_Mail(destination, Path, TextResources.GetText123())
                        End If
                        If print_option = 2 Then
                            Send_Mail(destination, Path, TextResources.GetText124())
                        End If
                    End If
                Catch ex As Exception

                    ' Send_Mail logs its own failures, so this Catch only sees exceptions raised
                    ' outside its Try blocks.
                    Logger.Log(Logger.ErrorLevel.CRITICAL, TextResources.GetText125() + ex.Message, 0)
                End Try

            End If
        End If

    End Sub

    ''' <summary>
    ''' Echoes the message to the console and stores it through db with the GetText126 source and
    ''' current epoch time. db must already be assigned.
    ''' </summary>
    Private Sub ConsoleLog(stringa As String)

        Console.WriteLine(stringa)
        db.WriteConsoleLog(stringa, TextResources.GetText126(), ManagementDate.DateTimeToEpoch(Now))

    End Sub

    ''' <summary>
    ''' Lists PopulatedSoftwares in a five-column table of name, vendor, version, install date and
    ''' Monitor flag, and mails the file. It does not touch the database. An empty collection gives
    ''' a report with only the label row. The file is always saved; Send_Mail skips the send itself
    ''' for the sentinel destination.
    ''' </summary>
    Sub docToPDF_Software(destination As String)

        Dim filtro = TextResources.GetText0()
        Dim document1 = New Document
        Dim sec = document1.AddSection()
        sec.PageSetup.LeftMargin = 35
        sec.PageSetup.PageFormat = PageFormat.A4
        sec.PageSetup.Orientation = Orientation.Portrait
        sec.PageSetup.HorizontalPageBreak = True
        sec.PageSetup.StartingNumber = 1
        sec.PageSetup.TopMargin = 125
        Dim Table = sec.AddTable()
        Table.BottomPadding = 0
        Table.LeftPadding = 0
        Table.RightPadding = 0
        Table.TopPadding = 0
        ' Every column is left-aligned with 0.5 borders; no font size is set per column here,
        ' unlike the print report.
        Dim colum = Table.AddColumn(TextResources.GetText85())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5

        colum = Table.AddColumn(TextResources.GetText127())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText96())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText89())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText90())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        Dim row As MigraDoc.DocumentObjectModel.Tables.Row
        row = Table.AddRow
        row.HeadingFormat = True
        row.Format.Font.Size = 7.5
        row.Shading.Color = MigraDoc.DocumentObjectModel.Colors.LightSkyBlue 'Colore titolo
        ' The five labels are written by index into the first row.
        For I = 0 To 4
            Select Case I
                Case 0
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText91(), TextFormat.Bold) 'Nome software
                Case 1
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText92(), TextFormat.Bold) 'Vendor
                Case 2
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText128(), TextFormat.Bold) 'version
                Case 3
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText129(), TextFormat.Bold) 'install date
                Case 4
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText130(), TextFormat.Bold)


            End Select
        Next
        ' One row per software, with a 7.5-point font.
        For Each SFTS In PopulatedSoftwares
            row = Table.AddRow
            For k = 0 To 4
                row.Format.Font.Size = 7.5
                Select Case k
                    Case 0
                        Dim name As String = TextResources.GetText0()
                        ' Names of 50 characters or more are cut to their first 50; shorter names
                        ' are used whole.
                        If SFTS.NomeSoftware.ToString.Length >= 50 Then
                            name = SFTS.NomeSoftware.ToString.Substring(0, 50)
                        Else
                            name = SFTS.NomeSoftware.ToString
                        End If
                        row.Cells(k).AddParagraph().AddFormattedText(name)
                    Case 1
                        row.Cells(k).AddParagraph().AddFormattedText(SFTS.Vendor)
                    Case 2
                        row.Cells(k).AddParagraph().AddFormattedText(SFTS.VersioneSoftware)
                    Case 3
                        ' DatePC is stored as epoch time and shown as the DateTime's default text.
                        Dim datae = ManagementDate.EpochToDateTime(SFTS.DatePC)
                        Dim installdate As String = datae.ToString
                        row.Cells(k).AddParagraph().AddFormattedText(installdate)
                    Case 4
                        ' The Monitor value is printed as its text form.
                        row.Cells(k).AddParagraph().AddFormattedText(SFTS.Monitor.ToString)
                End Select
            Next
        Next

        Dim footer = New Paragraph
        footer.Format.Font.Size = 7
        footer.Format.Alignment = ParagraphAlignment.Right

        footer.AddText(TextResources.GetText107())
        footer.AddPageField()
        footer.AddText(TextResources.GetText108())
        footer.AddNumPagesField()
        sec.Footers.Primary.Add(footer)

        ' Add an image to the document
        Dim para = New Paragraph

        para.Format.Alignment = ParagraphAlignment.Left
        Dim image = para.AddImage(AppDomain.CurrentDomain.BaseDirectory & logo)
        image.Width = MigraDoc.DocumentObjectModel.Unit.FromMillimeter(40)


        Dim title1 = New Paragraph
        title1.Format.Alignment = ParagraphAlignment.Center
        title1.Format.Font.Size = 12
        title1.AddFormattedText(TextResources.GetText131(), TextFormat.Bold)

        Dim noteStampa = New Paragraph
        noteStampa.Format.Alignment = ParagraphAlignment.Right
        noteStampa.Format.Font.Size = 7
        noteStampa.AddFormattedText(TextResources.GetText112() + Now.Date)
        Dim filtroPrint = New Paragraph
        filtroPrint.Format.Alignment = ParagraphAlignment.Left

        ' The filter line comes from software. Above 80 characters the top margin grows from 125
        ' to 160 so the longer header fits above the table.
        filtro = software
        If filtro.Length > 80 Then
            sec.PageSetup.TopMargin = 160

        End If
        sec.Headers.Primary.Add(noteStampa)
        sec.Headers.Primary.Add(para)
        sec.Headers.Primary.Add(title1)
        ' The filter paragraph is always added to the header, even when empty.
        If filtro.Length > 0 Then filtroPrint.AddFormattedText(TextResources.GetText114() + filtro)
        sec.Headers.Primary.Add(filtroPrint)



        ' Create a renderer and prepare (=layout) the document
        Dim renderer = New PdfDocumentRenderer()
        renderer.Document = document1
        renderer.RenderDocument()


        ' Save the document...
        Dim rnd1Value As Single
        Randomize()
        ' Gives a random number from 1 to 256 for the file name, as in the print report.
        rnd1Value = 256 * Rnd() + 1
        Dim rnd1 As Integer = Int(rnd1Value)
        ' Same naming scheme as the other reports, with this report's own prefix.
        Dim filename = TextResources.GetText132() & Date.Today.Day & Date.Today.Month & Date.Today.Year & TextResources.GetText116() & Date.Now.Minute & Date.Now.Second & rnd1 & TextResources.GetText117()
        Dim Path = AppDomain.CurrentDomain.BaseDirectory & TextResources.GetText121() & filename
        renderer.PdfDocument.Save(Path)
        System.Threading.Thread.Sleep(2500)
        Try
            ' Mailed with the GetText122 type, the same one used for print_option 0.
            Send_Mail(destination, Path, TextResources.GetText122())

        Catch ex As Exception
            Logger.Log(Logger.ErrorLevel.CRITICAL, TextResources.GetText125() + ex.Message, 0)
        End Try


    End Sub

    ''' <summary>
    ''' Builds the landscape licence summary. Each PopulatedSAM entry becomes one row with name,
    ''' type, purchase cost, maintenance cost, licences in use, licences owned and the remainder.
    ''' Entries whose filter contains GetText142 are counted from operating systems. All others are
    ''' counted from matching software, by computer, by user or by processor count depending on Mode
    ''' and Type. It uses its own local db, so the shared field is neither read nor changed.
    ''' </summary>
    Sub docToPDF_RepSAM(destination As String)
        Dim db As Database
        Dim document1 = New Document
        Dim conf = DatabasePassword.GetInstance().GetConfig()
        ' The same instance choice as elsewhere, made with And instead of AndAlso, so both sides
        ' are always evaluated.
        If conf.MSSqlIstance.ToString.Length > 0 And conf.SQLUser.Length > 0 Then
            db = Database.GetInstance(True, conf)
        Else
            db = Database.GetInstance(False, conf)
        End If
        conf = db.GetConfig(False)
        Dim sec = document1.AddSection()
        sec.PageSetup.LeftMargin = 35
        sec.PageSetup.Orientation = Orientation.Landscape
        sec.PageSetup.PageFormat = PageFormat.A4
        sec.PageSetup.HorizontalPageBreak = True
        sec.PageSetup.StartingNumber = 1
        sec.PageSetup.TopMargin = 125
        Dim Table = sec.AddTable()
        Table.BottomPadding = 0
        Table.LeftPadding = 0
        Table.RightPadding = 0
        Table.TopPadding = 0
        Dim colum = Table.AddColumn(TextResources.GetText133())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum.Format.Font.Size = 8
        colum = Table.AddColumn(TextResources.GetText88())
        colum.Format.Font.Size = 8
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText95())
        colum.Format.Font.Size = 8
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText95())
        colum.Format.Font.Size = 8
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText90())
        colum.Format.Font.Size = 8
        colum.Format.Alignment = ParagraphAlignment.Center
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText90())
        colum.Format.Font.Size = 8
        colum.Format.Alignment = ParagraphAlignment.Center
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText134())
        colum.Format.Font.Size = 8
        colum.Format.Alignment = ParagraphAlignment.Center
        colum.Format.Borders.Width = 0.5
        Dim row As MigraDoc.DocumentObjectModel.Tables.Row
        row = Table.AddRow
        row.HeadingFormat = True
        row.Format.Font.Size = 7.5
        row.Shading.Color = MigraDoc.DocumentObjectModel.Colors.LightSkyBlue 'Colore titolo
        row.Format.Font.Size = 8

        row.Cells(0).AddParagraph().AddFormattedText(TextResources.GetText135(), TextFormat.Bold) 'name sam
        row.Cells(1).AddParagraph().AddFormattedText(TextResources.GetText136(), TextFormat.Bold)
        row.Cells(2).AddParagraph().AddFormattedText(TextResources.GetText137(), TextFormat.Bold)
        row.Cells(3).AddParagraph().AddFormattedText(TextResources.GetText138(), TextFormat.Bold)
        row.Cells(4).AddParagraph().AddFormattedText(TextResources.GetText139(), TextFormat.Bold)
        row.Cells(5).AddParagraph().AddFormattedText(TextResources.GetText140(), TextFormat.Bold)
        row.Cells(6).AddParagraph().AddFormattedText(TextResources.GetText141(), TextFormat.Bold)

        ' newin, precount and premount are reset per entry below, count per software item.
        Dim newin As Integer = 0
        Dim newsft As Integer
        Dim precount As Decimal = 0
        Dim premount As Decimal = 0
        Dim count As Integer = 0
        Dim piu As String = TextResources.GetText0()
        Dim meno As String = TextResources.GetText0()
        Dim totali As String = TextResources.GetText0()
        ' Every entry gets a row, added before its cells are filled.
        For Each sam In PopulatedSAM

            row = Table.AddRow
            Dim listacomputer = New List(Of ITAssetTool.DataType.Computer)
            Dim listauser = New List(Of String)
            ' Filters without GetText142 take the software-based branch; the Else at the end
            ' handles the operating-system branch.
            If Not (sam.Filter.ToString.Contains(TextResources.GetText142())) Then
                Dim mySoftware = db.GetSoftware(sam.Filter, Nothing, Nothing, False)

                newin = 0
                precount = 0
                premount = 0
                Dim obj As Object = Nothing
                For Each Software As ITAssetTool.DataType.Software In mySoftware
                    count = 0
                    ' GetText143 mode counts computers. Other modes count users.
                    If sam.Mode = TextResources.GetText143() Then

                        ' Fetches the computers that have this software, using a condition built
                        ' from GetText144, the software id and GetText145.
                        obj = db.GetResulSAM(TextResources.GetText144() & Software.Id_Software & TextResources.GetText145())
                        If Not sam.Type = TextResources.GetText146() Then
                            For Each c In obj

                                ' listacomputer is fresh per entry, so a computer matching several
                                ' software items counts once within this entry.
                                If Not listacomputer.Contains(c) Then
                                    listacomputer.Add(c)
                                    newin += 1
                                End If
                            Next
                        Else
                            'Porcccessori
                            For Each c As ITAssetTool.DataType.Computer In obj
                                ' Processor-type entries add GetCountCPU for each computer instead
                                ' of counting computers.
                                count += db.GetCountCPU(TextResources.GetText147() & c.Id)
                            Next

                            newin += count
                        End If

                    Else

                        ' In user mode, each computer's last user is counted once per entry,
                        ' compared against every user stored so far.
                        Dim samComputers = db.GetResulSAM(TextResources.GetText144() & Software.Id_Software & TextResources.GetText145())
                        For Each pc In samComputers
                            Dim Stopped = False
                            Dim User = db.Get_Last_User_Used_a_Computer(pc.Id)
                            For Each storedUser In listauser
                                If storedUser = User Then
                                    Stopped = True
                                    Exit For
                                End If
                            Next
                            If Stopped = False Then
                                listauser.Add(User)
                                newin += 1
                            End If

                        Next
                        ' Users returned by GetResultUserSAM, read through the late-bound
                        ' GetText18 property, join the same list. A user already counted from a
                        ' computer is not counted again.
                        obj = db.GetResultUserSAM(TextResources.GetText144() & Software.Id_Software & TextResources.GetText145())
                        If Not sam.Type = TextResources.GetText146() Then

                            For Each c In obj
                                Dim Stopped = False
                                For Each storedUser In listauser
                                    If storedUser = CallByName(c, TextResources.GetText18(), CallType.Get) Then
                                        Stopped = True
                                        Exit For
                                    End If
                                Next
                                If Stopped = False Then
                                    listauser.Add(CallByName(c, TextResources.GetText18(), CallType.Get))
                                    newin += 1
                                End If

                            Next

                        Else
                            ' Processor-type entries in user mode ignore the user list and add CPU
                            ' counts from the same computer query instead.
                            obj = db.GetResulSAM(TextResources.GetText144() & Software.Id_Software & TextResources.GetText145())
                            'Porcccessori
                            For Each c As ITAssetTool.DataType.Computer In obj
                                count += db.GetCountCPU(TextResources.GetText147() & c.Id)
                            Next

                            newin += count
                        End If

                    End If
                Next
                Dim mult As Integer = 1
                ' Any multiplier other than GetText0 is converted to Integer, so a non-numeric
                ' value throws here.
                If Not sam.Multiplier = TextResources.GetText0() Then mult = sam.Multiplier
                Dim references = db.GetReference(TextResources.GetText148() & sam.Id & TextResources.GetText145())
                newsft = 0
                For Each provide In references
                    ' A provision counts if it has not expired (Expry at or after now in epoch
                    ' time) or if it has a purchase cost, so paid perpetual licences always count.
                    If provide.Expry >= ManagementDate.DateTimeToEpoch(Now) Or provide.PurcahaseCost > 0 Then
                        ' Quantity is added unless NotCount is set. Processor-type entries add
                        ' sam.Core once per provision instead of Qty.
                        If provide.NotCount = False And Not sam.Type = TextResources.GetText146() Then newsft += provide.Qty
                        If provide.NotCount = False And sam.Type = TextResources.GetText146() Then newsft += Trim(sam.Core)
                        precount += provide.PurcahaseCost
                        ' Maintenance cost is added whole when the purchase date is earlier than
                        ' the expiry; a zero or negative span adds nothing.
                        Dim days As Integer = DateDiff(DateInterval.Day, ManagementDate.EpochToDateTime(provide.Phurchase), ManagementDate.EpochToDateTime(provide.Expry))

                        If days > 0 Then

                            premount += provide.MantenanceCost

                        End If
                    End If
                Next
                ' Remainder is owned times multiplier minus in use. For example, provisions of 10
                ' and 5 with multiplier 2 give 30 owned; 12 in use leaves 18, and 35 in use leaves
                ' -5. A zero multiplier shows GetText150 for total and remainder.
                If mult <> 0 And IsNumeric(mult) Then
                    piu = TextResources.GetText149() & newin
                    totali = newsft * mult
                    meno = TextResources.GetText149() & totali - newin
                Else
                    piu = TextResources.GetText149() & newin
                    totali = TextResources.GetText150()
                    meno = TextResources.GetText150()
                End If
                Dim samName = TextResources.GetText149() & sam.Name
                Dim samType = TextResources.GetText149() & sam.Type
                Dim price = TextResources.GetText149() & precount
                ' The suffix GetText151 is added only when the amount's text has no comma. For
                ' example, 12 gets it, but 12,5 in a comma-decimal culture does not.
                If precount.ToString.Split(",").Length < 2 Then price = precount & TextResources.GetText151()
                Dim maintenanceText As String = premount

                If premount.ToString.Split(",").Length < 2 Then maintenanceText = premount & TextResources.GetText151()

                ' The two cost cells are right-aligned.
                row.Cells(2).Format.Alignment = ParagraphAlignment.Right
                row.Cells(3).Format.Alignment = ParagraphAlignment.Right

                ' Names longer than 50 characters are cut to 50 and followed by GetText152.
                If samName.Length > 50 Then

                    row.Cells(0).AddParagraph().AddFormattedText(Microsoft.VisualBasic.Left(samName, 50) & TextResources.GetText152(), TextFormat.NotBold) 'Name SAM
                Else
                    row.Cells(0).AddParagraph().AddFormattedText(samName, TextFormat.NotBold) 'Name SAM
                End If
                row.Cells(1).AddParagraph().AddFormattedText(samType, TextFormat.NotBold) 'TYPE human
                row.Cells(2).AddParagraph().AddFormattedText(price, TextFormat.NotBold) 'price in use
                row.Cells(3).AddParagraph().AddFormattedText(maintenanceText, TextFormat.NotBold) ' manutentione
                row.Cells(4).AddParagraph().AddFormattedText(piu, TextFormat.NotBold) 'En use
                row.Cells(5).AddParagraph().AddFormattedText(totali, TextFormat.NotBold) 'total
                ' A numeric negative remainder is shown in red; anything else, including the
                ' GetText150 text, is shown in black.
                If IsNumeric(meno) Then
                    If meno < 0 Then
                        row.Cells(6).AddParagraph().AddFormattedText(meno, TextFormat.NotBold).Font.Color = MigraDoc.DocumentObjectModel.Colors.Red
                    Else
                        row.Cells(6).AddParagraph().AddFormattedText(meno, TextFormat.NotBold).Font.Color = MigraDoc.DocumentObjectModel.Colors.Black

                    End If
                Else
                    row.Cells(6).AddParagraph().AddFormattedText(meno, TextFormat.NotBold).Font.Color = MigraDoc.DocumentObjectModel.Colors.Black
                End If

            Else
                ' Operating-system branch: the OS records matching the entry's filter decide what
                ' counts as in use.
                Dim OStoUse = db.GetOs(sam.Filter, Nothing)
                Dim useros = New List(Of String)
                ' In GetText98 mode, distinct last users of the matching computers are counted.
                ' Otherwise distinct computer ids are counted. Each lookup reads pco(0), so every
                ' Id_Computer is expected to match a computer.
                If sam.Mode = TextResources.GetText98() Then

                    For Each o In OStoUse
                        Dim pco = db.GetComputer(TextResources.GetText153() & o.Id_Computer & TextResources.GetText154(), True)
                        Dim us = db.Get_Last_User_Used_a_Computer(pco(0).Id)
                        If Not useros.Contains(us) Then useros.Add(us)

                    Next
                Else
                    For Each o In OStoUse
                        Dim pco = db.GetComputer(TextResources.GetText153() & o.Id_Computer & TextResources.GetText154(), True)

                        If Not useros.Contains(pco(0).Id) Then useros.Add(pco(0).Id)

                    Next

                End If
                Dim references = db.GetReference(TextResources.GetText148() & sam.Id & TextResources.GetText145())
                newsft = 0
                newin = 0
                precount = 0
                premount = 0
                For Each provide In references
                    If provide.Expry >= ManagementDate.DateTimeToEpoch(Now) Or provide.PurcahaseCost > 0 Then
                        If provide.NotCount = False Then newsft += provide.Qty
                        precount += provide.PurcahaseCost
                        Dim days As Integer = DateDiff(DateInterval.Day, ManagementDate.EpochToDateTime(provide.Phurchase), ManagementDate.EpochToDateTime(provide.Expry))
                        ' Here maintenance is annualised per provision and rounded to 2 decimals.
                        ' For example, 100 over a 730-day span gives 50, and 100 over 365 days
                        ' gives 100.
                        If days > 0 Then premount += Math.Round(provide.MantenanceCost / days * 365, 2)
                    End If
                Next
                Dim mult As Integer = 1
                ' IsNumeric(mult) tests the Integer variable, so the branch is decided by whether
                ' a multiplier is set. In use is the size of the distinct user or computer list.
                If Not sam.Multiplier = TextResources.GetText0() And IsNumeric(mult) Then
                    mult = sam.Multiplier
                    piu = TextResources.GetText149() & useros.Count
                    totali = newsft * mult
                    meno = TextResources.GetText149() & totali - piu
                Else
                    If Not sam.Multiplier = TextResources.GetText0() Then mult = sam.Multiplier
                    ' Without a multiplier, in use is the size of the same list, and the remainder
                    ' shows GetText150.
                    piu = TextResources.GetText149() & useros.Count
                    totali = TextResources.GetText150()
                    meno = TextResources.GetText150()
                End If
                Dim samName = TextResources.GetText149() & sam.Name
                Dim samType = TextResources.GetText149() & sam.Type
                Dim price = TextResources.GetText149() & precount
                If precount.ToString.Split(",").Length < 2 Then price = precount & TextResources.GetText151()
                Dim maintenanceText As String = premount

                If premount.ToString.Split(",").Length < 2 Then maintenanceText = premount & TextResources.GetText151()


                ' totali is recomputed after the branch. The total cell therefore always shows
                ' newsft times mult, even where the branch set it to GetText150.
                totali = newsft * mult
                row.Cells(2).Format.Alignment = ParagraphAlignment.Right
                row.Cells(3).Format.Alignment = ParagraphAlignment.Right

                ' Unlike the software branch, the name is written without the 50-character cut.
                row.Cells(0).AddParagraph().AddFormattedText(samName, TextFormat.NotBold) 'Name SAM
                row.Cells(1).AddParagraph().AddFormattedText(samType, TextFormat.NotBold) 'TYPE human
                row.Cells(2).AddParagraph().AddFormattedText(price, TextFormat.NotBold) 'price in use
                row.Cells(3).AddParagraph().AddFormattedText(maintenanceText, TextFormat.NotBold) ' manutentione
                row.Cells(4).AddParagraph().AddFormattedText(piu, TextFormat.NotBold) 'En use
                row.Cells(5).AddParagraph().AddFormattedText(totali, TextFormat.NotBold) 'total
                If IsNumeric(meno) Then
                    If meno < 0 Then
                        row.Cells(6).AddParagraph().AddFormattedText(meno, TextFormat.NotBold).Font.Color = MigraDoc.DocumentObjectModel.Colors.Red
                    Else
                        row.Cells(6).AddParagraph().AddFormattedText(meno, TextFormat.NotBold).Font.Color = MigraDoc.DocumentObjectModel.Colors.Black

                    End If
                Else
                    row.Cells(6).AddParagraph().AddFormattedText(meno, TextFormat.NotBold).Font.Color = MigraDoc.DocumentObjectModel.Colors.Black
                End If
            End If

        Next
        Dim footer = New Paragraph
        footer.Format.Font.Size = 7
        footer.Format.Alignment = ParagraphAlignment.Right

        footer.AddText(TextResources.GetText107())
        footer.AddPageField()
        footer.AddText(TextResources.GetText108())
        footer.AddNumPagesField()
        sec.Footers.Primary.Add(footer)

        ' Add an image to the document
        Dim para = New Paragraph

        para.Format.Alignment = ParagraphAlignment.Left
        Dim image = para.AddImage(AppDomain.CurrentDomain.BaseDirectory & logo)
        image.Width = MigraDoc.DocumentObjectModel.Unit.FromMillimeter(40)


        Dim title1 = New Paragraph
        title1.Format.Alignment = ParagraphAlignment.Center
        title1.Format.Font.Size = 12
        title1.AddFormattedText(TextResources.GetText155(), TextFormat.Bold)
        Dim noteStampa = New Paragraph
        noteStampa.Format.Alignment = ParagraphAlignment.Right
        noteStampa.Format.Font.Size = 7
        noteStampa.AddFormattedText(TextResources.GetText112() + Now.Date)
        Dim filtroPrint = New Paragraph
        filtroPrint.Format.Alignment = ParagraphAlignment.Left
        ' Only print note, logo and title go into the header. This report adds no filter line.
        sec.Headers.Primary.Add(noteStampa)
        sec.Headers.Primary.Add(para)
        sec.Headers.Primary.Add(title1)


        Dim rnd1Value As Single
        Randomize()
        ' The random part of the name is drawn before rendering but is used the same way as in the
        ' other reports.
        rnd1Value = 256 * Rnd() + 1
        Dim rnd1 As Integer = Int(rnd1Value)
        Dim renderer = New PdfDocumentRenderer()
        renderer.Document = document1
        renderer.RenderDocument()
        ' Save the document...

        Dim filename = TextResources.GetText156() & Date.Today.Day & Date.Today.Month & Date.Today.Year & TextResources.GetText116() & Date.Now.Minute & Date.Now.Second & rnd1 & TextResources.GetText117()
        Dim Path = AppDomain.CurrentDomain.BaseDirectory & TextResources.GetText121() & filename
        renderer.PdfDocument.Save(Path)
        System.Threading.Thread.Sleep(2500)
        Try
            ' Mailed with the GetText157 type.
            Send_Mail(destination, Path, TextResources.GetText157())
        Catch ex As Exception
            Logger.Log(Logger.ErrorLevel.CRITICAL, TextResources.GetText125() + ex.Message, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Lists PopulatedUsers as computer, user name, domain, domain role, IP and date in six
    ''' columns, then saves and mails the file. It does not touch the database.
    ''' </summary>
    Sub docToPDF_User(destination As String)

        Dim filtro = TextResources.GetText0()
        Dim document1 = New Document
        Dim sec = document1.AddSection()
        sec.PageSetup.LeftMargin = 35
        sec.PageSetup.PageFormat = PageFormat.A4
        sec.PageSetup.Orientation = Orientation.Portrait
        sec.PageSetup.HorizontalPageBreak = True
        sec.PageSetup.StartingNumber = 1
        sec.PageSetup.TopMargin = 125

        Dim Table = sec.AddTable()
        Table.BottomPadding = 0
        Table.LeftPadding = 0
        Table.RightPadding = 0
        Table.TopPadding = 0
        Dim colum = Table.AddColumn(TextResources.GetText89())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText88())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText96())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText96())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText96())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText89())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        Dim row As MigraDoc.DocumentObjectModel.Tables.Row
        row = Table.AddRow
        row.HeadingFormat = True
        row.Format.Font.Size = 7.5
        row.Shading.Color = MigraDoc.DocumentObjectModel.Colors.LightSkyBlue 'Colore titolo
        ' The six labels are written by index into the first row.
        For I = 0 To 5
            Select Case I
                Case 0
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText158(), TextFormat.Bold) 'Nome PC
                Case 1
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText17(), TextFormat.Bold) 'user name
                Case 2
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText159(), TextFormat.Bold)  'Domain
                Case 3
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText160(), TextFormat.Bold)  'Domain Role
                Case 4
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText161(), TextFormat.Bold) 'ip
                Case 5
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText129(), TextFormat.Bold)  'install date

            End Select
        Next
        For Each us In PopulatedUsers
            row = Table.AddRow
            For k = 0 To 5
                row.Format.Font.Size = 7.5
                Select Case k
                    Case 0
                        ' The first column shows Id_Computer as stored rather than a looked-up
                        ' computer name.
                        row.Cells(k).AddParagraph().AddFormattedText(us.Id_Computer)
                    Case 1

                        row.Cells(k).AddParagraph().AddFormattedText(us.Username)

                    Case 2

                        row.Cells(k).AddParagraph().AddFormattedText(us.Domain)
                    Case 3

                        row.Cells(k).AddParagraph().AddFormattedText(us.DomainRole)
                    Case 4
                        row.Cells(k).AddParagraph().AddFormattedText(us.IP)
                    Case 5
                        ' DatePc is converted from epoch time and shown as the DateTime's default
                        ' text.
                        Dim datae = ManagementDate.EpochToDateTime(us.DatePc)
                        Dim installdate As String = datae.ToString
                        row.Cells(k).AddParagraph().AddFormattedText(installdate)

                End Select
            Next
        Next

        Dim footer = New Paragraph
        footer.Format.Font.Size = 7
        footer.Format.Alignment = ParagraphAlignment.Right

        footer.AddText(TextResources.GetText107())
        footer.AddPageField()
        footer.AddText(TextResources.GetText108())
        footer.AddNumPagesField()
        sec.Footers.Primary.Add(footer)

        ' Add an image to the document
        Dim para = New Paragraph

        para.Format.Alignment = ParagraphAlignment.Left
        Dim image = para.AddImage(AppDomain.CurrentDomain.BaseDirectory & logo)
        image.Width = MigraDoc.DocumentObjectModel.Unit.FromMillimeter(40)


        Dim title1 = New Paragraph
        title1.Format.Alignment = ParagraphAlignment.Center
        title1.Format.Font.Size = 12
        title1.AddFormattedText(TextResources.GetText162(), TextFormat.Bold)

        Dim noteStampa = New Paragraph
        noteStampa.Format.Alignment = ParagraphAlignment.Right
        noteStampa.Format.Font.Size = 7
        noteStampa.AddFormattedText(TextResources.GetText112() + Now.Date)
        Dim filtroPrint = New Paragraph
        filtroPrint.Format.Alignment = ParagraphAlignment.Left

        ' The filter comes from user. Above 80 characters the top margin grows to 160.
        filtro = user
        If filtro.Length > 80 Then
            sec.PageSetup.TopMargin = 160

        End If
        sec.Headers.Primary.Add(noteStampa)
        sec.Headers.Primary.Add(para)
        sec.Headers.Primary.Add(title1)
        If filtro.Length > 0 Then filtroPrint.AddFormattedText(TextResources.GetText114() + filtro)
        ' Unlike the other reports, the filter paragraph is added to the header only when there is
        ' a filter.
        If filtro.Length > 0 Then sec.Headers.Primary.Add(filtroPrint)



        ' Create a renderer and prepare (=layout) the document
        Dim renderer = New PdfDocumentRenderer()
        renderer.Document = document1
        renderer.RenderDocument()


        ' Save the document...
        Dim rnd1Value As Single
        Randomize()
        rnd1Value = 256 * Rnd() + 1
        Dim rnd1 As Integer = Int(rnd1Value)
        Dim filename = TextResources.GetText163() & Date.Today.Day & Date.Today.Month & Date.Today.Year & TextResources.GetText116() & Date.Now.Minute & Date.Now.Second & rnd1 & TextResources.GetText117()
        Dim Path = AppDomain.CurrentDomain.BaseDirectory & TextResources.GetText121() & filename
        renderer.PdfDocument.Save(Path)
        System.Threading.Thread.Sleep(2500)
        Try
            ' Mailed with the GetText7 type.
            Send_Mail(destination, Path, TextResources.GetText7())

        Catch ex As Exception
            Logger.Log(Logger.ErrorLevel.CRITICAL, TextResources.GetText125() + ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Lists PopulatedProcess as computer, process name, memory and date in four columns, then
    ''' saves and mails the file. It does not touch the database.
    ''' </summary>
    Sub docToPDF_Process(destination As String)

        Dim filtro = TextResources.GetText0()
        Dim document1 = New Document
        Dim sec = document1.AddSection()
        sec.PageSetup.LeftMargin = 35
        sec.PageSetup.PageFormat = PageFormat.A4
        sec.PageSetup.HorizontalPageBreak = True
        sec.PageSetup.Orientation = Orientation.Portrait
        sec.PageSetup.StartingNumber = 1
        sec.PageSetup.TopMargin = 125

        Dim Table = sec.AddTable()
        Table.BottomPadding = 0
        Table.LeftPadding = 0
        Table.RightPadding = 0
        Table.TopPadding = 0
        Dim colum = Table.AddColumn(TextResources.GetText89())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText87())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText96())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText89())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        Dim row As MigraDoc.DocumentObjectModel.Tables.Row
        row = Table.AddRow
        row.HeadingFormat = True
        row.Format.Font.Size = 7.5
        row.Shading.Color = MigraDoc.DocumentObjectModel.Colors.LightSkyBlue 'Colore titolo
        ' The four labels are written by index into the first row.
        For I = 0 To 3
            Select Case I
                Case 0
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText158(), TextFormat.Bold) 'Nome PC
                Case 1
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText164(), TextFormat.Bold) 'name
                Case 2
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText165(), TextFormat.Bold)
                Case 3
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText129(), TextFormat.Bold)  'date

            End Select
        Next
        For Each process In PopulatedProcess
            row = Table.AddRow
            For k = 0 To 3
                row.Format.Font.Size = 7.5
                Select Case k
                    Case 0
                        ' Id_Computer is printed as stored.
                        row.Cells(k).AddParagraph().AddFormattedText(process.Id_Computer)
                    Case 1
                        row.Cells(k).AddParagraph().AddFormattedText(process.NameProcess)
                    Case 2
                        row.Cells(k).AddParagraph().AddFormattedText(process.MemoryProcess)
                    Case 3
                        ' DateProcess is converted from epoch time before printing.
                        Dim datae = ManagementDate.EpochToDateTime(process.DateProcess)
                        Dim installdate As String = datae.ToString
                        row.Cells(k).AddParagraph().AddFormattedText(installdate)

                End Select
            Next
        Next

        Dim footer = New Paragraph
        footer.Format.Font.Size = 7
        footer.Format.Alignment = ParagraphAlignment.Right

        footer.AddText(TextResources.GetText107())
        footer.AddPageField()
        footer.AddText(TextResources.GetText108())
        footer.AddNumPagesField()
        sec.Footers.Primary.Add(footer)

        ' Add an image to the document
        Dim para = New Paragraph

        para.Format.Alignment = ParagraphAlignment.Left
        Dim image = para.AddImage(AppDomain.CurrentDomain.BaseDirectory & logo)
        image.Width = MigraDoc.DocumentObjectModel.Unit.FromMillimeter(40)


        Dim title1 = New Paragraph
        title1.Format.Alignment = ParagraphAlignment.Center
        title1.Format.Font.Size = 12
        title1.AddFormattedText(TextResources.GetText166(), TextFormat.Bold)

        Dim noteStampa = New Paragraph
        noteStampa.Format.Alignment = ParagraphAlignment.Right
        noteStampa.Format.Font.Size = 7
        noteStampa.AddFormattedText(TextResources.GetText112() + Now.Date)
        Dim filtroPrint = New Paragraph
        filtroPrint.Format.Alignment = ParagraphAlignment.Left

        ' The filter comes from process_filter. Above 80 characters the top margin grows to 160.
        filtro = process_filter
        If filtro.Length > 80 Then
            sec.PageSetup.TopMargin = 160

        End If
        sec.Headers.Primary.Add(noteStampa)
        sec.Headers.Primary.Add(para)
        sec.Headers.Primary.Add(title1)
        If filtro.Length > 0 Then filtroPrint.AddFormattedText(TextResources.GetText114() + filtro)
        sec.Headers.Primary.Add(filtroPrint)


        ' Create a renderer and prepare (=layout) the document
        Dim renderer = New PdfDocumentRenderer()
        renderer.Document = document1
        renderer.RenderDocument()


        ' Save the document...
        Dim rnd1Value As Single
        Randomize()
        rnd1Value = 256 * Rnd() + 1
        Dim rnd1 As Integer = Int(rnd1Value)
        Dim filename = TextResources.GetText167() & Date.Today.Day & Date.Today.Month & Date.Today.Year & TextResources.GetText116() & Date.Now.Minute & Date.Now.Second & rnd1 & TextResources.GetText117()
        Dim Path = AppDomain.CurrentDomain.BaseDirectory & TextResources.GetText121() & filename
        renderer.PdfDocument.Save(Path)
        System.Threading.Thread.Sleep(2500)
        Try
            ' Mailed with the GetText168 type.
            Send_Mail(destination, Path, TextResources.GetText168())

        Catch ex As Exception
            Logger.Log(Logger.ErrorLevel.CRITICAL, TextResources.GetText125() + ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Lists PopulatedOS as computer, OS name, bits, version and date in five columns, then saves
    ''' and mails the file. It logs its start and does not touch the database.
    ''' </summary>
    Sub docToPDF_OS(destination As String)

        Logger.Log(Logger.ErrorLevel.INFORMATION, TextResources.GetText169(), 0)

        Dim filtro = TextResources.GetText0()
        Dim document1 = New Document
        Dim sec = document1.AddSection()
        sec.PageSetup.LeftMargin = 35
        sec.PageSetup.PageFormat = PageFormat.A4
        sec.PageSetup.Orientation = Orientation.Portrait
        sec.PageSetup.HorizontalPageBreak = True
        sec.PageSetup.StartingNumber = 1
        sec.PageSetup.TopMargin = 125

        Dim Table = sec.AddTable()
        Table.BottomPadding = 0
        Table.LeftPadding = 0
        Table.RightPadding = 0
        Table.TopPadding = 0
        Dim colum = Table.AddColumn(TextResources.GetText89())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText170())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText90())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText127())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText89())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        Dim row As MigraDoc.DocumentObjectModel.Tables.Row
        row = Table.AddRow
        row.HeadingFormat = True
        row.Format.Font.Size = 7.5

        ' The loop runs to 6, but only cases 0 to 4 exist, so only five labels are written. This
        ' first row gets no shading colour.
        For I = 0 To 6
            Select Case I
                Case 0
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText158(), TextFormat.Bold) 'Nome PC
                Case 1
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText171(), TextFormat.Bold) 'name
                Case 2
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText172(), TextFormat.Bold)
                Case 3
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText173(), TextFormat.Bold)  'version

                Case 4
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText129(), TextFormat.Bold)  'date

            End Select
        Next
        For Each osd In PopulatedOS
            row = Table.AddRow
            ' The loop runs to 5, but only cases 0 to 4 write cells.
            For k = 0 To 5
                row.Format.Font.Size = 7.5
                Select Case k
                    Case 0
                        row.Cells(k).AddParagraph().AddFormattedText(osd.Id_Computer)
                    Case 1
                        Dim name As String = TextResources.GetText0()
                        Try
                            ' Substring(0, 47) throws for names shorter than 47 characters, and
                            ' the Catch then uses the full name. The net effect is a cut at 47
                            ' characters.
                            name = osd.NameOS.ToString.Substring(0, 47)
                        Catch ex As Exception
                            name = osd.NameOS.ToString
                        End Try
                        row.Cells(k).AddParagraph().AddFormattedText(name)
                    Case 2
                        row.Cells(k).AddParagraph().AddFormattedText(osd.BitOS)
                    Case 3
                        row.Cells(k).AddParagraph().AddFormattedText(osd.VersionOS)
                    Case 4
                        ' OPSDate is converted from epoch time, and the DateTime becomes text
                        ' through an implicit conversion.
                        Dim datae = ManagementDate.EpochToDateTime(osd.OPSDate)
                        Dim installdate As String = datae
                        row.Cells(k).AddParagraph().AddFormattedText(installdate)

                End Select
            Next
        Next
        Dim footer = New Paragraph
        footer.Format.Font.Size = 7
        footer.Format.Alignment = ParagraphAlignment.Right

        footer.AddText(TextResources.GetText107())
        footer.AddPageField()
        footer.AddText(TextResources.GetText108())
        footer.AddNumPagesField()
        sec.Footers.Primary.Add(footer)

        ' Add an image to the document
        Dim para = New Paragraph

        para.Format.Alignment = ParagraphAlignment.Left
        Dim image = para.AddImage(AppDomain.CurrentDomain.BaseDirectory & logo)
        image.Width = MigraDoc.DocumentObjectModel.Unit.FromMillimeter(40)


        Dim title1 = New Paragraph
        title1.Format.Alignment = ParagraphAlignment.Center
        title1.Format.Font.Size = 12
        title1.AddFormattedText(TextResources.GetText174(), TextFormat.Bold)

        Dim noteStampa = New Paragraph
        noteStampa.Format.Alignment = ParagraphAlignment.Right
        noteStampa.Format.Font.Size = 7
        noteStampa.AddFormattedText(TextResources.GetText112() + Now.Date)

        Dim filtroPrint = New Paragraph
        filtroPrint.Format.Alignment = ParagraphAlignment.Left
        ' The filter comes from os. Above 80 characters the top margin grows to 160.
        filtro = os

        If filtro.Length > 80 Then
            sec.PageSetup.TopMargin = 160

        End If
        sec.Headers.Primary.Add(noteStampa)
        sec.Headers.Primary.Add(para)
        sec.Headers.Primary.Add(title1)
        If filtro.Length > 0 Then filtroPrint.AddFormattedText(TextResources.GetText114() + filtro)
        sec.Headers.Primary.Add(filtroPrint)


        ' Create a renderer and prepare (=layout) the document
        Dim renderer = New PdfDocumentRenderer()
        renderer.Document = document1
        renderer.RenderDocument()


        ' Save the document...
        Dim rnd1Value As Single
        Randomize()
        rnd1Value = 256 * Rnd() + 1
        Dim rnd1 As Integer = Int(rnd1Value)
        Dim filename = TextResources.GetText175() & Date.Today.Day & Date.Today.Month & Date.Today.Year & TextResources.GetText116() & Date.Now.Minute & Date.Now.Second & rnd1 & TextResources.GetText117()
        Dim Path = AppDomain.CurrentDomain.BaseDirectory & TextResources.GetText121() & filename
        renderer.PdfDocument.Save(Path)
        System.Threading.Thread.Sleep(2500)
        Try
            ' Mailed with the GetText3 type.
            Send_Mail(destination, Path, TextResources.GetText3())

        Catch ex As Exception
            Logger.Log(Logger.ErrorLevel.CRITICAL, TextResources.GetText125() + ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Lists PopulatedAudit events in eight columns: computer, event id, type, description, user,
    ''' domain, source and date. It then saves and mails the file. Both parameters are untyped
    ''' Object, and filter is printed in the header as given.
    ''' </summary>
    Sub DocToPDF_Audit(filter, destination)


        Dim document1 = New Document
        Dim sec = document1.AddSection()
        sec.PageSetup.LeftMargin = 35
        sec.PageSetup.Orientation = Orientation.Portrait
        sec.PageSetup.PageFormat = PageFormat.A4
        sec.PageSetup.HorizontalPageBreak = True
        sec.PageSetup.StartingNumber = 1
        sec.PageSetup.TopMargin = 125

        Dim Table = sec.AddTable()
        Table.BottomPadding = 0
        Table.LeftPadding = 0
        Table.RightPadding = 0
        Table.TopPadding = 0
        Dim colum = Table.AddColumn(TextResources.GetText89())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText90())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText176())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText89())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText95())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText96())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText134())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText96())

        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        Dim row As MigraDoc.DocumentObjectModel.Tables.Row
        row = Table.AddRow
        row.HeadingFormat = True
        row.Format.Font.Size = 7.5
        row.Shading.Color = MigraDoc.DocumentObjectModel.Colors.LightSkyBlue 'Colore titolo
        ' The loop runs to 8, but only cases 0 to 7 exist, matching the eight columns.
        For I = 0 To 8
            Select Case I
                Case 0

                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText158(), TextFormat.Bold) 'Nome PC
                Case 1

                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText177(), TextFormat.Bold) 'id event

                Case 2
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText136(), TextFormat.Bold) 'type log
                Case 3
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText178(), TextFormat.Bold) 'description
                Case 4
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText17(), TextFormat.Bold) 'user
                Case 5
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText159(), TextFormat.Bold) 'domain
                Case 6
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText179(), TextFormat.Bold)
                Case 7
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText129(), TextFormat.Bold)  'date

            End Select
        Next
        For Each evento In PopulatedAudit
            row = Table.AddRow
            For k = 0 To 7
                row.Format.Font.Size = 7.5
                Select Case k
                    Case 0
                        ' Event fields are printed as stored; only the date is converted from
                        ' epoch time.
                        row.Cells(k).AddParagraph().AddFormattedText(evento.Id_Computer)
                    Case 1
                        row.Cells(k).AddParagraph().AddFormattedText(evento.IdEvent)
                    Case 2
                        row.Cells(k).AddParagraph().AddFormattedText(evento.Type)
                    Case 3
                        row.Cells(k).AddParagraph().AddFormattedText(evento.Description)

                    Case 4
                        row.Cells(k).AddParagraph().AddFormattedText(evento.UserName)
                    Case 5
                        row.Cells(k).AddParagraph().AddFormattedText(evento.Domain)
                    Case 6
                        row.Cells(k).AddParagraph().AddFormattedText(evento.Source)
                    Case 7
                        Dim datae = ManagementDate.EpochToDateTime(evento.Datepc)
                        Dim installdate As String = datae.ToString
                        row.Cells(k).AddParagraph().AddFormattedText(installdate)

                End Select
            Next
        Next

        Dim footer = New Paragraph
        footer.Format.Font.Size = 7
        footer.Format.Alignment = ParagraphAlignment.Right

        footer.AddText(TextResources.GetText107())
        footer.AddPageField()
        footer.AddText(TextResources.GetText108())
        footer.AddNumPagesField()
        sec.Footers.Primary.Add(footer)

        ' Add an image to the document
        Dim para = New Paragraph

        para.Format.Alignment = ParagraphAlignment.Left
        Dim image = para.AddImage(AppDomain.CurrentDomain.BaseDirectory & logo)
        image.Width = MigraDoc.DocumentObjectModel.Unit.FromMillimeter(40)


        Dim title1 = New Paragraph
        title1.Format.Alignment = ParagraphAlignment.Center
        title1.Format.Font.Size = 12
        title1.AddFormattedText(TextResources.GetText180(), TextFormat.Bold)

        Dim noteStampa = New Paragraph
        noteStampa.Format.Alignment = ParagraphAlignment.Right
        noteStampa.Format.Font.Size = 7
        noteStampa.AddFormattedText(TextResources.GetText112() + Now.Date)
        Dim filtroPrint = New Paragraph
        filtroPrint.Format.Alignment = ParagraphAlignment.Left

        sec.Headers.Primary.Add(noteStampa)
        sec.Headers.Primary.Add(para)
        sec.Headers.Primary.Add(title1)
        ' The filter line is added through a late-bound call to the paragraph method named by
        ' GetText181. Its text is GetText114 followed by filter, and it is added even when filter
        ' is empty.
        CallByName(filtroPrint, TextResources.GetText181(), CallType.Method, TextResources.GetText114() & filter)
        sec.Headers.Primary.Add(filtroPrint)


        ' Create a renderer and prepare (=layout) the document
        Dim renderer = New PdfDocumentRenderer()
        renderer.Document = document1
        renderer.RenderDocument()


        ' Save the document...
        Dim rnd1Value As Single
        Randomize()
        rnd1Value = 256 * Rnd() + 1
        Dim rnd1 As Integer = Int(rnd1Value)
        Dim filename = TextResources.GetText182() & Date.Today.Day & Date.Today.Month & Date.Today.Year & TextResources.GetText116() & Date.Now.Minute & Date.Now.Second & rnd1 & TextResources.GetText117()
        Dim Path = AppDomain.CurrentDomain.BaseDirectory & TextResources.GetText121() & filename
        renderer.PdfDocument.Save(Path)
        System.Threading.Thread.Sleep(2500)

        Try
            ' Mailed with the GetText13 type.
            Send_Mail(destination, Path, TextResources.GetText13())

        Catch ex As Exception
            Logger.Log(Logger.ErrorLevel.CRITICAL, TextResources.GetText125() + ex.Message, 0)

        End Try
    End Sub

    ''' <summary>
    ''' Lists PopulatedComputers on a landscape page with a 20-point left margin. The nine columns
    ''' hold name, maker, model, system type, RAM, antivirus, software, date and whether every
    ''' installed software is approved. It assigns the shared db field because the approval column
    ''' queries the database for each row.
    ''' </summary>
    Sub docToPDF_Computer(destination As String)

        Dim conf = DatabasePassword.GetInstance().GetConfig()
        ' Uses And rather than AndAlso, so SQLUser.Length is evaluated even when the instance name
        ' is empty.
        If conf.MSSqlIstance.ToString.Length > 0 And conf.SQLUser.Length > 0 Then
            db = Database.GetInstance(True, conf)
        Else
            db = Database.GetInstance(False, conf)
        End If
        conf = db.GetConfig(False)
        Dim filtro = TextResources.GetText0()
        Dim document1 = New Document
        Dim sec = document1.AddSection()
        sec.PageSetup.LeftMargin = 20
        sec.PageSetup.PageFormat = PageFormat.A4
        sec.PageSetup.Orientation = Orientation.Landscape
        sec.PageSetup.HorizontalPageBreak = True
        sec.PageSetup.StartingNumber = 1
        sec.PageSetup.TopMargin = 125
        Dim Table = sec.AddTable()
        Table.BottomPadding = 0
        Table.LeftPadding = 0
        Table.RightPadding = 0
        Table.TopPadding = 0
        Dim colum = Table.AddColumn(TextResources.GetText89())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText183())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText184())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText134())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText90())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText127())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText87())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5

        colum.Format.Borders.Width = 0.5
        colum = Table.AddColumn(TextResources.GetText89())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        ' The last column, for approval, is centred; the earlier ones are left-aligned.
        colum = Table.AddColumn(TextResources.GetText185())
        colum.Format.Alignment = ParagraphAlignment.Left
        colum.Format.Borders.Width = 0.5
        colum.Format.Alignment = ParagraphAlignment.Center

        Dim row As MigraDoc.DocumentObjectModel.Tables.Row
        row = Table.AddRow
        row.HeadingFormat = True
        row.Format.Font.Size = 7.5
        row.Shading.Color = MigraDoc.DocumentObjectModel.Colors.LightSkyBlue 'Colore titolo
        For I = 0 To 8
            Select Case I
                Case 0

                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText158(), TextFormat.Bold) 'Nome PC
                Case 1

                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText99(), TextFormat.Bold)

                Case 2
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText100(), TextFormat.Bold)
                Case 3
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText186(), TextFormat.Bold) 'SYS TYPE
                Case 4
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText187(), TextFormat.Bold)  ' RAM

                Case 5
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText188(), TextFormat.Bold) 'AV
                Case 6
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText189(), TextFormat.Bold)  'all software in
                Case 7
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText129(), TextFormat.Bold)  'date
                Case 8
                    row.Cells(I).AddParagraph().AddFormattedText(TextResources.GetText101(), TextFormat.Bold)  'approved

            End Select
        Next
        For Each pc In PopulatedComputers
            row = Table.AddRow
            For k = 0 To 8
                row.Format.Font.Size = 7.5
                Select Case k
                    Case 0
                        row.Cells(k).AddParagraph().AddFormattedText(pc.ComputerName)
                    Case 1

                        ' Makers above 20 characters are cut to 20 and followed by GetText5.
                        ' Models use the same rule at 30 characters.
                        If pc.Manufacturer.Length > 20 Then
                            row.Cells(k).AddParagraph().AddFormattedText(Microsoft.VisualBasic.Left(pc.Manufacturer, 20) & TextResources.GetText5())
                        Else
                            row.Cells(k).AddParagraph().AddFormattedText(pc.Manufacturer)

                        End If
                    Case 2
                        If pc.Model.Length > 30 Then
                            row.Cells(k).AddParagraph().AddFormattedText(Microsoft.VisualBasic.Left(pc.Model, 30) & TextResources.GetText5())
                        Else
                            row.Cells(k).AddParagraph().AddFormattedText(pc.Model)

                        End If
                    Case 3

                        row.Cells(k).AddParagraph().AddFormattedText(pc.SystemType)
                    Case 4
                        Dim ram = pc.PhisycalMemory
                        ' RAM is right-aligned and printed as its text form.
                        row.Cells(k).Format.Alignment = ParagraphAlignment.Right
                        row.Cells(k).AddParagraph().AddFormattedText(ram.ToString)
                    Case 5
                        ' Antivirus names above 27 characters are cut to 30 and followed by
                        ' GetText190. A 28- to 30-character name therefore keeps all its text and
                        ' still gets the suffix.
                        If pc.Antivirus.Length > 27 Then
                            row.Cells(k).AddParagraph().AddFormattedText(Microsoft.VisualBasic.Left(pc.Antivirus, 30) & TextResources.GetText190())

                        Else
                            row.Cells(k).AddParagraph().AddFormattedText(pc.Antivirus)

                        End If


                    Case 6
                        row.Cells(k).AddParagraph().AddFormattedText(pc.Office)
                    Case 7
                        ' Only the first 10 characters of PcDate's text are passed to
                        ' EpochToDateTime, so a longer number is cut to its leading ten digits
                        ' before conversion.
                        Dim datae = ManagementDate.EpochToDateTime(pc.PcDate.ToString.Substring(0, 10))
                        Dim installdate As String = datae
                        row.Cells(k).AddParagraph().AddFormattedText(installdate)
                    Case 8
                        'Ogni Software più recente sarà approvato
                        ' Gestione software nuovo monitor
                        Dim appro = db.GetIfCompletlyApproved(pc)
                        row.Cells(k).AddParagraph().AddFormattedText(appro.ToString)

                End Select
            Next
        Next

        Dim footer = New Paragraph
        footer.Format.Font.Size = 7
        footer.Format.Alignment = ParagraphAlignment.Right

        footer.AddText(TextResources.GetText107())
        footer.AddPageField()
        footer.AddText(TextResources.GetText108())
        footer.AddNumPagesField()
        sec.Footers.Primary.Add(footer)

        ' Add an image to the document
        Dim para = New Paragraph

        para.Format.Alignment = ParagraphAlignment.Left
        Dim image = para.AddImage(AppDomain.CurrentDomain.BaseDirectory & logo)
        image.Width = MigraDoc.DocumentObjectModel.Unit.FromMillimeter(40)


        Dim title1 = New Paragraph
        title1.Format.Alignment = ParagraphAlignment.Center
        title1.Format.Font.Size = 12
        title1.AddFormattedText(TextResources.GetText191(), TextFormat.Bold)

        Dim noteStampa = New Paragraph
        noteStampa.Format.Alignment = ParagraphAlignment.Right
        noteStampa.Format.Font.Size = 7
        noteStampa.AddFormattedText(TextResources.GetText112() + Now.Date)
        Dim filtroPrint = New Paragraph
        filtroPrint.Format.Alignment = ParagraphAlignment.Left

        ' The filter comes from computer. Above 80 characters the top margin grows to 160.
        filtro = computer
        If filtro.Length > 80 Then
            sec.PageSetup.TopMargin = 160

        End If
        sec.Headers.Primary.Add(noteStampa)
        sec.Headers.Primary.Add(para)
        sec.Headers.Primary.Add(title1)
        If filtro.Length > 0 Then filtroPrint.AddFormattedText(TextResources.GetText114() + filtro)
        sec.Headers.Primary.Add(filtroPrint)

        ' Create a renderer and prepare (=layout) the document
        Dim renderer = New PdfDocumentRenderer()
        renderer.Document = document1
        renderer.RenderDocument()


        ' Save the document...
        Dim rnd1Value As Single
        Randomize()

        rnd1Value = 256 * Rnd() + 1
        Dim rnd1 As Integer = Int(rnd1Value)
        Dim filename = TextResources.GetText192() & Date.Today.Day & Date.Today.Month & Date.Today.Year & TextResources.GetText116() & Date.Now.Minute & Date.Now.Second & rnd1 & TextResources.GetText117()
        Dim Path = AppDomain.CurrentDomain.BaseDirectory & TextResources.GetText121() & filename
        renderer.PdfDocument.Save(Path)
        System.Threading.Thread.Sleep(2500)
        Try
            ' Mailed with the GetText6 type.
            Send_Mail(destination, Path, TextResources.GetText6())

        Catch ex As Exception

            Logger.Log(Logger.ErrorLevel.CRITICAL, TextResources.GetText125() + ex.Message, 0)
        End Try
    End Sub


End Class
End Namespace
