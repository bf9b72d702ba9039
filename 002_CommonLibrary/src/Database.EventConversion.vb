Imports System.Data.SQLite
Imports CommonLibrary.ITAssetTool.DataType
Imports ur.ux


Partial Public Class Database

    Function Convert_event_to_new(ByVal Computername, ByVal Type_tmp, ByVal Message, ByVal Data)


        Computername = Computername.ToString()

        ' Type_tmp must split on Ck into at least two parts: part 0 is the category and part 1 is
        ' the event ID. With fewer parts, EvId(1) throws, and no handler in this method catches
        ' it, so the exception reaches the caller.
        Dim EvId() As String = Split(Type_tmp, Ck)
        Dim Category_str As String = Trim(EvId(0))
        ' Trim removes padding left around the separator, so the length check and the numeric
        ' tests below see only the ID text.
        Dim EventLogID As String = Trim(EvId(1))
        ' The five extracted fields start at Ck. A branch replaces a field only when the row it
        ' reads exists, so a field whose row is missing keeps this start value, or the value from
        ' an earlier pass, into the record.
        Dim Nome_Evento As String = Ck
        Dim Livello As String = Ck
        Dim Utente_ As String = Ck
        Dim Process_ As String = Ck
        Dim System_ As String = Ck

        'Amministration
        If EventLogID.Length > 0 Then

            ' The ID tests are separate Ifs rather than ElseIf, but every tested value is
            ' distinct, so at most one branch runs. CDbl throws on non-numeric text such as
            ' "45a2", and nothing here catches it. Callers therefore get Nothing only for a blank
            ' ID, never for a malformed one.
            If CDbl(EventLogID) = 551 Then
                ' Each branch decrypts Message with pippa and splits it into rows. The row numbers
                ' used below are zero-based positions in that array and rely on the message
                ' keeping the fixed line layout of its event type.
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    ' Every read follows this pattern. LastIndexOf finds where the last t starts,
                    ' Substring keeps everything from one position past it, and Trim strips the
                    ' padding. If t starts at index 12 of a 20-character row, 7 characters remain;
                    ' if t is absent, -1 + 1 = 0 keeps the whole row. A missing row throws
                    ' IndexOutOfRangeException, which the empty Catch swallows, leaving the field
                    ' unchanged.
                    Dim Start1 As Integer = (MSG_Row(2).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(2).Substring(Start1 + 1).Trim()

                Catch ex As Exception 'something went wrong
                End Try

                ' Each read has its own Try, so a missing row 4 does not undo the user value
                ' already taken from row 2.
                Try
                    Dim Start1 As Integer = (MSG_Row(4).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(4).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                ' Only 551 overrides the category taken from Type_tmp. Every other ID keeps part 0
                ' of the split.
                Category_str = TE

            End If

            ' For 4634, the first pass reads the user from row 4, the process from row 5 and the
            ' system from row 10. No event name or level is read, so both keep their start values.
            If CDbl(EventLogID) = 4634 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(4).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(4).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(5).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(5).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    System_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try


                ' The second pass runs when the row-10 value is not numeric. It reads the same
                ' user and process rows; only the system row differs, 8 instead of 10.
                If IsNumeric(System_) = False Then

                    Try
                        Dim Start1 As Integer = (MSG_Row(4).LastIndexOf(t)) 'start tag
                        Utente_ = MSG_Row(4).Substring(Start1 + 1).Trim()

                    Catch ex As Exception 'something went wrong
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(5).LastIndexOf(t)) 'start tag
                        Process_ = MSG_Row(5).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(8).LastIndexOf(t)) 'start tag
                        System_ = MSG_Row(8).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                End If

            End If

            ' For 4624, the first pass takes user, process, event name, system and level from rows
            ' 18, 19, 32, 9 and 36.
            If CDbl(EventLogID) = 4624 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(18).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(18).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(19).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(19).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(32).LastIndexOf(t)) 'start tag
                    Nome_Evento = MSG_Row(32).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(9).LastIndexOf(t)) 'start tag
                    System_ = MSG_Row(9).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                ' The level uses IndexOf instead of LastIndexOf, so it keeps all text after the
                ' first t, including any later t in that row. The same holds for every level read
                ' below that uses IndexOf.
                Try
                    Dim Start1 As Integer = (MSG_Row(36).IndexOf(t)) 'start tag
                    Livello = MSG_Row(36).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                ' When row 9 gives an empty system value, the message is read again with a shorter
                ' layout: rows 12, 13, 23, 8 and 27. Each field is overwritten only if its row
                ' exists, so the record can mix values from both passes.
                If System_.Length = 0 Then
                    Try
                        Dim Start1 As Integer = (MSG_Row(12).LastIndexOf(t)) 'start tag
                        Utente_ = MSG_Row(12).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(13).LastIndexOf(t)) 'start tag
                        Process_ = MSG_Row(13).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(23).LastIndexOf(t)) 'start tag
                        Nome_Evento = MSG_Row(23).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(8).LastIndexOf(t)) 'start tag
                        System_ = MSG_Row(8).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(27).IndexOf(t)) 'start tag
                        Livello = MSG_Row(27).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                End If
            End If

            ' For 4740, the user comes from row 10, the process from row 5 and the event name from
            ' row 13. The system is not read from the message.
            If CDbl(EventLogID) = 4740 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(5).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(5).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(13).LastIndexOf(t)) 'start tag
                    Nome_Evento = MSG_Row(13).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                ' The system field is set back to its start value, so any value from an earlier
                ' read never reaches the record for this ID.
                Try
                    System_ = Ck

                Catch ex As Exception
                End Try

            End If

            ' The 4720 branch and the account and group branches that follow read only the user
            ' (row 10) and the process (row 11). They then set the event name and system to Ck,
            ' whatever the message holds.
            If CDbl(EventLogID) = 4720 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(11).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(11).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try


                ' These assignments sit after the Try blocks, so they run even when a row read
                ' above failed.
                Nome_Evento = Ck
                System_ = Ck

            End If

            If CDbl(EventLogID) = 4722 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(11).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(11).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try


                Nome_Evento = Ck
                System_ = Ck

            End If

            ' 4723 takes the process from row 5, not row 11 as its neighbours do, matching the
            ' 4740 layout.
            If CDbl(EventLogID) = 4723 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(5).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(5).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(13).LastIndexOf(t)) 'start tag
                    Nome_Evento = MSG_Row(13).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Nome_Evento = Ck
                System_ = Ck

            End If

            If CDbl(EventLogID) = 4724 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(11).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(11).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Nome_Evento = Ck
                System_ = Ck

            End If

            If CDbl(EventLogID) = 4725 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(11).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(11).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try


                Nome_Evento = Ck
                System_ = Ck

            End If

            If CDbl(EventLogID) = 4726 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(11).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(11).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try


                Nome_Evento = Ck
                System_ = Ck

            End If

            If CDbl(EventLogID) = 4727 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(11).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(11).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Nome_Evento = Ck
                System_ = Ck

            End If


            'user member group added - security
            If CDbl(EventLogID) = 4728 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(11).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(11).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Nome_Evento = Ck
                System_ = Ck

            End If

            ' 4729 also follows the 4740 layout (rows 10, 5 and 13) rather than the 10/11 layout
            ' of the group branches around it.
            If CDbl(EventLogID) = 4729 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(5).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(5).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(13).LastIndexOf(t)) 'start tag
                    Nome_Evento = MSG_Row(13).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    System_ = Ck

                Catch ex As Exception
                End Try

            End If

            If CDbl(EventLogID) = 4730 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(11).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(11).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Nome_Evento = Ck
                System_ = Ck

            End If

            If CDbl(EventLogID) = 4767 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(11).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(11).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Nome_Evento = Ck
                System_ = Ck

            End If

            'account logon
            If CDbl(EventLogID) = 4625 Then
                ' For 4625, the first pass reads user, process, event name, system and level from
                ' rows 12, 13, 26, 8 and 30.
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(12).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(12).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(13).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(13).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(26).LastIndexOf(t)) 'start tag
                    Nome_Evento = MSG_Row(26).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(8).LastIndexOf(t)) 'start tag
                    System_ = MSG_Row(8).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(30).IndexOf(t)) 'start tag
                    Livello = MSG_Row(30).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                ' The fallback runs when row 8 gave an empty system value. Here the event name
                ' comes from row 23 and the level from row 22, replacing rows 26 and 30; user,
                ' process and system use the same rows as before.
                If System_.Length = 0 Then
                    Try
                        Dim Start1 As Integer = (MSG_Row(12).LastIndexOf(t)) 'start tag
                        Utente_ = MSG_Row(12).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(13).LastIndexOf(t)) 'start tag
                        Process_ = MSG_Row(13).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(23).LastIndexOf(t)) 'start tag
                        Nome_Evento = MSG_Row(23).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(8).LastIndexOf(t)) 'start tag
                        System_ = MSG_Row(8).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(22).IndexOf(t)) 'start tag
                        Livello = MSG_Row(22).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                End If

            End If

            ' For 528, the first pass reads rows 2, 4, 14, 8 and 10. The fallback below runs when
            ' the event name taken from row 14 is empty.
            If CDbl(EventLogID) = 528 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(2).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(2).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(4).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(4).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(14).LastIndexOf(t)) 'start tag
                    Nome_Evento = MSG_Row(14).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(8).LastIndexOf(t)) 'start tag
                    System_ = MSG_Row(8).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Livello = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                ' The second pass reads the same rows as the first except for the level, which
                ' comes from row 22 via IndexOf. If row 22 is absent, the level taken from row 10
                ' stays.
                If Nome_Evento.Length = 0 Then
                    Try
                        Dim Start1 As Integer = (MSG_Row(2).LastIndexOf(t)) 'start tag
                        Utente_ = MSG_Row(2).Substring(Start1 + 1).Trim()

                    Catch ex As Exception 'something went wrong
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(4).LastIndexOf(t)) 'start tag
                        Process_ = MSG_Row(4).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(14).LastIndexOf(t)) 'start tag
                        Nome_Evento = MSG_Row(14).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try
                    Try
                        Dim Start1 As Integer = (MSG_Row(8).LastIndexOf(t)) 'start tag
                        System_ = MSG_Row(8).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(22).IndexOf(t)) 'start tag
                        Livello = MSG_Row(22).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try
                End If
            End If

            ' For 529, the user and process come from rows 4 and 6. When row 14 gives no event
            ' name, the fallback switches them to rows 2 and 4 and rereads the other fields from
            ' the same rows.
            If CDbl(EventLogID) = 529 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(4).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(4).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(6).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(6).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(14).LastIndexOf(t)) 'start tag
                    Nome_Evento = MSG_Row(14).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(8).LastIndexOf(t)) 'start tag
                    System_ = MSG_Row(8).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                    Livello = MSG_Row(10).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                ' This check relies on the event name from row 14. If row 14 is missing, the name
                ' keeps its start value, and this test then depends on that value's length.
                If Nome_Evento.Length = 0 Then
                    Try
                        Dim Start1 As Integer = (MSG_Row(2).LastIndexOf(t)) 'start tag
                        Utente_ = MSG_Row(2).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(4).LastIndexOf(t)) 'start tag
                        Process_ = MSG_Row(4).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(14).LastIndexOf(t)) 'start tag
                        Nome_Evento = MSG_Row(14).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(8).LastIndexOf(t)) 'start tag
                        System_ = MSG_Row(8).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(10).LastIndexOf(t)) 'start tag
                        Livello = MSG_Row(10).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try
                End If
            End If

            ' For 644, the event name comes from row 28, with row 14 as the fallback when that is
            ' empty. This branch never sets a level, so Livello keeps its start value and passes
            ' unchanged into the trailing-segment step below.
            If CDbl(EventLogID) = 644 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(2).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(2).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(4).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(4).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(28).LastIndexOf(t)) 'start tag
                    Nome_Evento = MSG_Row(28).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(8).LastIndexOf(t)) 'start tag
                    System_ = MSG_Row(8).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                ' In this fallback only the event-name row changes (14 instead of 28). User,
                ' process and system are reread from rows 2, 4 and 8.
                If Nome_Evento.Length = 0 Then

                    Try
                        Dim Start1 As Integer = (MSG_Row(2).LastIndexOf(t)) 'start tag
                        Utente_ = MSG_Row(2).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(4).LastIndexOf(t)) 'start tag
                        Process_ = MSG_Row(4).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try


                    Try
                        Dim Start1 As Integer = (MSG_Row(14).LastIndexOf(t)) 'start tag
                        Nome_Evento = MSG_Row(14).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                    Try
                        Dim Start1 As Integer = (MSG_Row(8).LastIndexOf(t)) 'start tag
                        System_ = MSG_Row(8).Substring(Start1 + 1).Trim()

                    Catch ex As Exception
                    End Try

                End If

            End If

            ' This branch and the 538 branch compare the trimmed string directly to a number. VB
            ' converts the string for the comparison, so they match the same IDs that CDbl would.
            ' For 4647, the user comes from row 4 and the process from row 5.
            If Trim(EventLogID) = 4647 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(4).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(4).Substring(Start1 + 1).Trim()

                Catch ex As Exception 'something went wrong
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(5).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(5).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

            End If

            ' For 538, the user, process and system come from rows 2, 4 and 8. The event name and
            ' level stay at their start values.
            If Trim(EventLogID) = 538 Then
                Dim MSG_Row = AES.AES_Decrypt(Message, pippa).Split(vbNewLine)

                Try
                    Dim Start1 As Integer = (MSG_Row(2).LastIndexOf(t)) 'start tag
                    Utente_ = MSG_Row(2).Substring(Start1 + 1).Trim()

                Catch ex As Exception 'something went wrong
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(4).LastIndexOf(t)) 'start tag
                    Process_ = MSG_Row(4).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

                Try
                    Dim Start1 As Integer = (MSG_Row(8).LastIndexOf(t)) 'start tag
                    System_ = MSG_Row(8).Substring(Start1 + 1).Trim()

                Catch ex As Exception
                End Try

            End If


            'Controllo Contro problemi
            Computername = AES.AES_Encrypt(Computername, pippa)
            ' From here on, every field is encrypted with pippa. The category carries whatever the
            ' branches left, which is TE only for 551.
            Category_str = AES.AES_Encrypt(Category_str, pippa)
            ' The ID is trimmed again before encryption, so stray spaces never become part of the
            ' stored ciphertext.
            EventLogID = AES.AES_Encrypt(Trim(EventLogID), pippa)
            ' User names are lowercased before encryption, so one account written in different
            ' casing gives the same plaintext, for example "Admin" and "ADMIN" both become
            ' "admin".
            Utente_ = AES.AES_Encrypt(Utente_.ToLower(), pippa)
            ' The system value is trimmed before encryption, so padding cannot make the same
            ' system value encrypt from different plaintext.
            System_ = AES.AES_Encrypt(Trim(System_), pippa)

            ' This check runs on the plaintext level, before Livello is encrypted below. If the
            ' encryption moved above this point, the check and the split would see ciphertext
            ' instead.
            If Livello.Contains(CP) Then

                ' Split on a backslash and keep the last segment. For example, "a\b\c.exe" gives
                ' three parts and keeps "c.exe", while a value ending in a backslash becomes an
                ' empty string.
                Dim Exe_TEMP() = Livello.Split("\")
                Livello = Exe_TEMP(Exe_TEMP.Length - 1)

            End If


            ' The level, process and event name are encrypted only after the trailing-segment
            ' step, so Livello is stored in its shortened form.
            Livello = AES.AES_Encrypt(Livello, pippa)
            Process_ = AES.AES_Encrypt(Process_, pippa)
            Nome_Evento = AES.AES_Encrypt(Nome_Evento, pippa)

            ' Message arrives already encrypted with pippa (the branches above decrypt it), so it
            ' is stored as passed in; Data is encrypted from the value passed in. The rows
            ' decrypted above are never written back into Message.
            Data = AES.AES_Encrypt(Data, pippa)


            '''''' Trasformazione da DB vecchio in nuovo standard DB_NG
            Dim Item_Event As New Evento(Computername, EventLogID, System_, Category_str, Utente_, Process_, Livello, Nome_Evento, Message, Data, Data, 0)


            ' The Evento is built from the encrypted values above, with Data filling two
            ' consecutive arguments and a literal 0 last. The function has no declared return
            ' type, so callers receive the record as Object.
            Return Item_Event

        Else
            ' This is reached only when the trimmed event-ID part is empty. Callers must check for
            ' Nothing before using the result.
            Return Nothing
        End If

    End Function


End Class
