Imports System.Management

Imports System.DirectoryServices

Imports System.ServiceProcess




Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.Win32
Partial Public Class Searcher


    Implements IDisposable


    ''' <summary>
    ''' Scans every entry of a local event log named "ALL" in index order and builds a list of
    ''' Evento records for remote-session activity, logoffs, failed logins, lockouts and account or
    ''' group changes. Session and logoff entries are handled only when their message contains one
    ''' of the given admin names, while the security-change IDs and ID 551 are handled for every
    ''' entry in the time window. Two lists carried across loop iterations link logoffs to earlier
    ''' logons and keep one logoff per user. Any exception outside the inner Try blocks ends the
    ''' scan, and the events collected up to then are returned.
    ''' </summary>
    Public Shared Function read_event(admin As String, Optional host As String = "")

        Dim admins() As String = Strings.Split(admin, ur.ux.I)
        Dim all_events As New List(Of ITAssetTool.DataType.Evento)
        Dim all_target As String = "ALL"
        Try
            ' The log is always opened on the local machine; the host argument does not choose the
            ' machine and is only copied into some records.
            Dim evt As New System.Diagnostics.EventLog(all_target, System.Environment.MachineName)

            ' An empty log gives an empty list at once; a log that cannot be opened throws, and
            ' the outer Catch also returns the empty list.
            If evt.Entries.Count = 0 Then
                Console.WriteLine("boh windows powershell:" & all_target)
                Return all_events

            End If


            ' Shared by all the message parsers below and overwritten by each, so it holds no
            ' meaning between parsing steps.
            Dim index As Integer = 0
            Dim i As Integer = 0

            ' Holds names (or parsed values) from accepted session events; a later logoff entry is
            ' reported only if its user is already in this list, so a logon must come earlier in
            ' index order than its logoff.
            Dim userlist As New List(Of String)
            ' Users already given a logoff event during this call, so each user gets at most one
            ' logoff record per call.
            Dim userledlist As New List(Of String)


            ' The upper bound is fixed when the loop starts, so entries added to the log during
            ' the scan are not read.
            For i = 0 To evt.Entries.Count - 1
                ' Count is read again on each pass, so the loop stops if the log shrinks while it
                ' is being read, instead of indexing past the end.
                If i >= evt.Entries.Count Then Exit For  'leggere eventi processi
                Dim evento As EventLogEntry = evt.Entries(0 + i)


                ' And binds tighter than Or, so this reads as (recent And large) Or small: a log
                ' of 150,000 entries is read in full, while a log of 250,000 entries only yields
                ' entries generated in the last 48 hours.
                If Now.AddDays(-2) < evento.TimeGenerated And evt.Entries.Count > 200000 Or evt.Entries.Count <= 200000 Then

                    ' Becomes True when any admin name appears anywhere in the message text, not
                    ' only in the account field.
                    Dim adminMentioned As Boolean = False
                    For Each ad As String In admins
                        If evento.Message.ToString.Contains(ad) = True And Not ad Is Nothing Then
                            adminMentioned = True


                        End If
                    Next
                    If adminMentioned Then
                        'INIZIO
                        If (evento.InstanceId = 528 Or evento.InstanceId = 4624) And evento.Message.ToString.Contains("Type") AndAlso Not evento.Message.ToString.Contains("Microsoft-Windows-Remote Desktop Services") Then

                                ' Fields are found by their position among the
                                ' carriage-return-separated message lines, so every index below
                                ' depends on the exact message layout; a shorter message throws
                                ' inside the Try blocks or reaches the outer Catch.
                                Dim lines() As String = evento.Message.Split(Chr(13))
                                Dim logonTypeInt As Integer = 0
                                Dim intvalue As Integer = 0
                                Dim service As String = "NONE"
                                ' The four probes below run in sequence and each success
                                ' overwrites service, so the last one that matches wins:
                                ' Reconnection, then StartReconnection, then Disconnected, then
                                ' Logon.
                                Try


                                    index = lines(8).LastIndexOf(":")
                                    ' CType throws when the text after the last colon is not a
                                    ' number, and the empty Catch leaves service unchanged; once
                                    ' it succeeds, IsNumeric on an Integer is always True, so only
                                    ' the Contains test decides.
                                    intvalue = CType(lines(8).Substring(index + 1).Trim, Integer)
                                    If IsNumeric(intvalue) = True And lines(6).ToString.Contains("Account Name") Then
                                        service = "Logon"
                                        logonTypeInt = intvalue
                                    End If

                                Catch ex As Exception

                                End Try
                                Try
                                    index = lines(8).LastIndexOf(":")
                                    intvalue = CType(lines(8).Substring(index + 1).Trim, Integer)
                                    If IsNumeric(intvalue) = True And lines(14).ToString.Contains("Caller Computer Name") Then
                                        service = "Disconnected"
                                        logonTypeInt = intvalue
                                    End If

                                Catch ex As Exception

                                End Try
                                Try
                                    index = lines(8).LastIndexOf(":")
                                    intvalue = CType(lines(8).Substring(index + 1).Trim, Integer)
                                    If IsNumeric(intvalue) = True And lines(16).ToString.Contains("Caller User Name") Then
                                        service = "StartReconnection"
                                        logonTypeInt = intvalue
                                    End If

                                Catch ex As Exception

                                End Try
                                Try
                                    index = lines(9).LastIndexOf(":")
                                    intvalue = CType(lines(9).Substring(index + 1).Trim, Integer)
                                    If IsNumeric(intvalue) = True And evento.Message.ToString.Contains("Session ID") Then
                                        service = "Reconnection"
                                        logonTypeInt = intvalue
                                    End If

                                Catch ex As Exception

                                End Try
                                'service type
                                If logonTypeInt = 2 Or logonTypeInt = 10 Or logonTypeInt = 11 Then
                                    ' Only logon-type values 2, 10 or 11 reach this block; any
                                    ' other value, including the default 0 when every probe
                                    ' failed, produces no event.
                                    Dim hostname As String = "NONE"

                                    If service = "Logon" Then  'logon

                                        index = lines(14).LastIndexOf(":")
                                        hostname = lines(14).Substring(index + 1).Split(Chr(13))(0).Trim

                                        index = lines(6).LastIndexOf(":")
                                        Dim user() As String = lines(6).Substring(index + 1).Split(Chr(13))
                                        Console.WriteLine("Logon:" & user(0).Trim)
                                        userlist.Add(user(0).Trim)
                                        ' The event label joins a fixed prefix and the instance
                                        ' ID, so a 4624 entry becomes "LogOnRDP4624"; the time is
                                        ' passed both as text for the epoch conversion and as a
                                        ' DateTime.
                                        Dim evento1 As New ITAssetTool.DataType.Evento(hostname, "", "LogOnRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)
                                        all_events.Add(evento1)
                                    End If

                                    If service = "Disconnected" Then
                                        index = lines(14).LastIndexOf(":")
                                        Dim hostbool() As String = lines(14).Substring(index + 1).Split(Chr(13))


                                        If hostbool(0).Trim.StartsWith("1") = True Then  'disconection
                                            index = lines(22).LastIndexOf(":")
                                            hostname = lines(22).Substring(index + 1).Split(Chr(13))(0).Trim
                                            ' The parsed value starting with "1" is added to
                                            ' userlist here, not a user name.
                                            userlist.Add(hostbool(0).Trim)

                                            Dim evento1 As New ITAssetTool.DataType.Evento(hostname, "", "DisconnectionRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)
                                            all_events.Add(evento1)
                                        End If
                                    End If

                                    If service = "StartReconnection" Then
                                        index = lines(17).LastIndexOf(":")
                                        Dim hostbool() As String = lines(17).Substring(index + 1).Split(Chr(13))
                                        If hostbool(0).Trim.StartsWith("1") = True Then
                                            index = lines(24).LastIndexOf(":")
                                            hostname = lines(24).Substring(index + 1).Split(Chr(13))(0).Trim


                                            userlist.Add(hostbool(0).Trim)
                                            Dim evento1 As New ITAssetTool.DataType.Evento(hostname, "", "StartReconnectionRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)
                                            all_events.Add(evento1)
                                        End If
                                    End If
                                    ' Besides the service match, the message must also mention
                                    ' "Client IP Address" before a reconnection is recorded.
                                    If service = "Reconnection" And evento.Message.ToString.Contains("Client IP Address") Then 'session reconnection
                                        index = lines(20).LastIndexOf(":")
                                        Dim hostbool() As String = lines(20).Substring(index + 1).Split(Chr(13))
                                        If hostbool(0).Trim.StartsWith("1") = True Then
                                            index = lines(4).LastIndexOf(":")
                                            hostname = lines(4).Substring(index + 1).Split(Chr(13))(0).Trim.Replace(":3389", "")

                                            userlist.Add(hostbool(0).Trim)
                                            Dim evento1 As New ITAssetTool.DataType.Evento(hostname, "", "ReconnectionRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)
                                            all_events.Add(evento1)
                                        End If
                                    End If
                                End If

                        End If
                        'disconnected per user 4634 < sessionid
                        If (evento.InstanceId = 538 Or evento.InstanceId = 551 Or evento.InstanceId = 4634 Or evento.InstanceId = 4647) AndAlso Not evento.Message.ToString.Contains("Microsoft-Windows-Remote Desktop Services") Then
                            ' This branch runs for these IDs whether or not the session branch
                            ' above found anything, but it still requires an admin name in the
                            ' message.
                            Dim lines() As String = evento.Message.Split(Chr(13))
                            ' inde is declared as String, so the index becomes text and is
                            ' converted back to a number in the Substring call below, which
                            ' depends on implicit conversion being allowed.
                            Dim inde As String = lines(6).LastIndexOf(":")
                            Dim user() As String = lines(6).Substring(inde + 1).Split(Chr(13))
                            Dim usertocheck As String = user(0).Trim
                            Dim trovato As Boolean = False
                            ' A linear search; for a user with no earlier accepted session event
                            ' in this call, nothing is recorded.
                            For Each u As String In userlist
                                If u = usertocheck Then
                                    trovato = True
                                    Exit For
                                End If
                            Next
                            If trovato = True Then
                                Dim loggedoff As Boolean = False
                                Dim evento1 As ITAssetTool.DataType.Evento = Nothing
                                If evento.InstanceId = 538 Or evento.InstanceId = 551 Then
                                    ' The host is the first dot-separated label of the machine
                                    ' name, so "srv01.corp.local" becomes "srv01".
                                    Dim t() As String = evento.MachineName.Split(".")
                                    Dim hostname As String = t(0).Trim
                                    evento1 = New ITAssetTool.DataType.Evento(hostname, "", "Loggeoff" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)
                                End If
                                If evento.InstanceId = 4634 Or evento.InstanceId = 4647 Then
                                    Dim t() As String = evento.MachineName.Split(".")
                                    Dim hostname As String = t(0).Trim
                                    evento1 = New ITAssetTool.DataType.Evento(hostname, "", "Loggeoff" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)
                                End If
                                ' evento1 is always set for the four IDs that enter this branch,
                                ' so this check only matters if the ID test above changes.
                                If Not evento1 Is Nothing Then

                                    For Each u As String In userledlist
                                        If u = usertocheck Then
                                            loggedoff = True
                                        End If
                                    Next
                                    ' The first logoff for a user is kept and later ones are
                                    ' dropped, whatever their instance ID; a 551 entry is added by
                                    ' the 551 block below, which records every 551 entry once.
                                    If Not loggedoff Then
                                        userledlist.Add(usertocheck)
                                        If evento.InstanceId <> 551 Then all_events.Add(evento1)
                                    End If
                                End If


                            End If

                        End If

                        ' A 551 entry that mentions an admin is recorded here; the general 551
                        ' block below records the others.
                        If evento.InstanceId = 551 Then
                            Dim evento1 As ITAssetTool.DataType.Evento = Nothing
                            Dim t As String = evento.MachineName
                            Try
                                Dim l() As String = t.Split(".")
                                Console.WriteLine(l(0).Trim)
                                Dim systemo As String = l(0).Trim
                                evento1 = New ITAssetTool.DataType.Evento(systemo, "", "Loggeoff" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)
                            Catch ex As Exception
                                ' If splitting the machine name throws, the full MachineName is
                                ' used as the host.
                                Dim systemo As String = t
                                evento1 = New ITAssetTool.DataType.Evento(systemo, "", "Loggeoff" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)
                            End Try


                            all_events.Add(evento1)
                        End If
                    End If

                    'FINE


                    If evento.InstanceId = 529 Or evento.InstanceId = 644 Or evento.InstanceId = 4625 Or evento.InstanceId = 4740 Or evento.InstanceId = 4720 Or evento.InstanceId = 4722 Or evento.InstanceId = 4723 Or evento.InstanceId = 4724 Or evento.InstanceId = 4725 Or evento.InstanceId = 4726 Or evento.InstanceId = 4727 Or evento.InstanceId = 4728 Or evento.InstanceId = 4729 Or evento.InstanceId = 4730 Or evento.InstanceId = 4767 Then


                        ' This block is outside the admin-name check, so every entry in the time
                        ' window with one of these IDs is recorded, whoever it concerns.
                        Try
                            ' Fails when the message has fewer than seven lines; the Catch below
                            ' then skips the entry without adding anything.
                            Dim inde As String = evento.Message.Split(Chr(13))(6).LastIndexOf(":")
                            Dim evento1 As ITAssetTool.DataType.Evento = Nothing

                            If evento.InstanceId = 529 Then

                                ' These records take the host argument, which defaults to an empty
                                ' string, rather than the machine name of the entry.
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "FailedLoginRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If

                            ' The IDs for failed logins and lockouts share their prefixes, so 529
                            ' and 4625 both give "FailedLoginRDP…" and 644 and 4740 both give
                            ' "LockoutRDP…", told apart only by the appended ID.
                            If evento.InstanceId = 644 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "LockoutRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4625 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "FailedLoginRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If

                            If evento.InstanceId = 4740 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "LockoutRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4767 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "LockoutReleaseRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4720 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "UserCreationRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4722 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "AccountEnabledRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4723 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "PassChangeAttemptRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4724 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "PassResetRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4725 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "AccountDisabledRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4726 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "AccountDeletedRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4727 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "GroupSECCREATEDRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4728 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "GroupMemberAddedRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4729 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "GroupMemberRemovedRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If
                            If evento.InstanceId = 4730 Then
                                evento1 = New ITAssetTool.DataType.Evento(host, "", "GroupDeletedRDP" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)

                            End If



                            ' Every ID allowed in by the outer If has its own branch above, so
                            ' evento1 is always set by this point.
                            all_events.Add(evento1)
                        Catch ex As Exception

                        End Try
                    End If
                    ' Runs for every 551 entry in the time window without an admin name in its
                    ' message (the block above records those with one).
                    If evento.InstanceId = 551 And Not adminMentioned Then
                        Dim evento1 As ITAssetTool.DataType.Evento = Nothing
                        Dim t As String = evento.MachineName
                        Try
                            Dim l() As String = t.Split(".")
                            ' Writes the short host name to the console for each 551 entry handled
                            ' here.
                            Console.WriteLine(l(0).Trim)
                            Dim systemo As String = l(0).Trim
                            evento1 = New ITAssetTool.DataType.Evento(systemo, "", "Loggeoff" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)
                        Catch ex As Exception
                            Dim systemo As String = t
                            evento1 = New ITAssetTool.DataType.Evento(systemo, "", "Loggeoff" & evento.InstanceId, "None", "None", "None", "None", "None", evento.Message.ToString, ManagementDate.DateTimeToEpoch(evento.TimeGenerated.ToString), evento.TimeGenerated, 0)
                        End Try


                        all_events.Add(evento1)
                    End If

                End If

            Next


            ' Reached only when the whole loop finishes; if an exception leaves the loop early,
            ' the log is not closed here.
            evt.Close()

            Return all_events
        Catch ex As Exception
            ' Any exception that escapes the inner Try blocks, such as a short message in the
            ' logoff branch, ends the scan and returns the records gathered so far.
            Return all_events
        End Try


    End Function
  
End Class
