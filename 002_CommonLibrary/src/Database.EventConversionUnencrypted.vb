Imports System.Data.SQLite
Imports System.IO
Imports System.Management
Imports CommonLibrary.ITAssetTool.DataType

Partial Public Class Database
    ''' <summary>
    ''' The parameters have no declared types, so every call on them is resolved at run time.
    ''' Computername must be text. Type_tmp must hold an underscore-separated pair. Message is the
    ''' encrypted event text, and Data is a value that ManagementDate.EpochToDateTime turns into the
    ''' record's date. An Evento comes back for any non-empty code, even a code that no branch below
    ''' handles, and Nothing comes back only for an empty one.
    ''' </summary>
    Public Function Convert_event_to_new_Unencrypted(Computername, Type_tmp, Message, Data)
        ' Upper-casing makes the same host sent as "pc01" and as "PC01" produce one computer name
        ' in every record.
        Computername = Computername.ToUpper
        ' Only the first two parts are used. "A_4624" gives Kind "A" and Type "4624", and
        ' "A_B_4624" gives Type "B". Text with no underscore leaves spl(1) out of range, and the
        ' IndexOutOfRangeException is not caught here.
        Dim spl() As String = Split(Type_tmp, "_")
        Dim Kind = Trim(spl(0))
        Dim Type = Trim(spl(1))
        ' All five fields start as empty strings, so a field whose line is missing or unreadable
        ' is still stored as "" rather than Nothing. Visual Basic names are case-insensitive, so
        ' user and User further down are this same variable.
        Dim Domain, EventID, user, User_SID, Path As String
        user = ""
        EventID = ""
        User_SID = ""
        Domain = ""
        Path = ""
        ' Type is compared below with numbers such as 551, which converts the text to a number.
        ' Non-numeric text such as "abc" passes this length test but throws InvalidCastException
        ' at the first comparison. The If blocks are independent rather than ElseIf, but Type
        ' holds one value, so at most one of them runs.
        If Type.Length > 0 Then
            If Type = 551 Then
                'NTDOMAIN\NTUSER
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)
                ' Every branch follows the same pattern. The decrypted text is split on carriage
                ' returns only, so each line after the first keeps its leading line feed, and Trim
                ' removes it. LastIndexOf returns -1 when a line has no backslash, so Substring(0)
                ' keeps the whole line, while "CORP\bob" gives "bob". Each read has its own Try,
                ' so a message too short for one index leaves that field unchanged and the others
                ' are still read.
                Try
                    Dim domus = msgspl(2).LastIndexOf("\")
                    User_SID = msgspl(2).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(4).LastIndexOf("\")
                    Domain = msgspl(4).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                ' Kind is replaced only in this branch. Every other code keeps the first part of
                ' Type_tmp as the record's kind.
                Kind = "Login_ok"
            End If
            If Type = 4634 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)
                Try
                    Dim domus = msgspl(4).LastIndexOf("\")
                    User_SID = msgspl(4).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(5).LastIndexOf("\")
                    Domain = msgspl(5).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim doip = msgspl(10).LastIndexOf("\")
                    EventID = msgspl(10).Substring(doip + 1).Trim()
                Catch ex As Exception

                End Try

                If Not IsNumeric(EventID) Then
                    'NTDOMAIN\NTUSER
                    Try
                        Dim domus = msgspl(4).LastIndexOf("\")
                        User_SID = msgspl(4).Substring(domus + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dodom = msgspl(5).LastIndexOf("\")
                        Domain = msgspl(5).Substring(dodom + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim doip = msgspl(8).LastIndexOf("\")
                        EventID = msgspl(8).Substring(doip + 1).Trim()
                    Catch ex As Exception

                    End Try
                End If
            End If
            If Type = 4624 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)
                Try
                    Dim domus = msgspl(18).LastIndexOf("\")
                    User_SID = msgspl(18).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(19).LastIndexOf("\")
                    Domain = msgspl(19).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                ' This assigns the shared user variable. The casing differs from the declaration,
                ' but it is the same variable that is passed to Evento.
                Try
                    Dim doip = msgspl(32).LastIndexOf("\")
                    User = msgspl(32).Substring(doip + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim doip = msgspl(9).LastIndexOf("\")
                    EventID = msgspl(9).Substring(doip + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    ' IndexOf finds the first backslash, so the folders after it are kept.
                    ' "a\b\c.exe" gives "b\c.exe" here, where LastIndexOf would give "c.exe". A
                    ' line with no backslash is kept whole.
                    Dim doip = msgspl(36).IndexOf("\")
                    Path = msgspl(36).Substring(doip + 1).Trim()
                Catch ex As Exception

                End Try
                If EventID.Length = 0 Then
                    'NTDOMAIN\NTUSER
                    Try
                        Dim domus = msgspl(12).LastIndexOf("\")
                        User_SID = msgspl(12).Substring(domus + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dodom = msgspl(13).LastIndexOf("\")
                        Domain = msgspl(13).Substring(dodom + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim doip = msgspl(23).LastIndexOf("\")
                        User = msgspl(23).Substring(doip + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim doip = msgspl(8).LastIndexOf("\")
                        EventID = msgspl(8).Substring(doip + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dopa = msgspl(27).IndexOf("\")
                        Path = msgspl(27).Substring(dopa + 1).Trim()
                    Catch ex As Exception

                    End Try
                End If
            End If
            If Type = 4740 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(5).LastIndexOf("\")
                    Domain = msgspl(5).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dopa = msgspl(13).LastIndexOf("\")
                    user = msgspl(13).Substring(dopa + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    EventID = ""
                Catch ex As Exception

                End Try
            End If
            If Type = 4720 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(11).LastIndexOf("\")
                    Domain = msgspl(11).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                user = ""
                EventID = ""
            End If
            If Type = 4722 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(11).LastIndexOf("\")
                    Domain = msgspl(11).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                user = ""
                EventID = ""
            End If
            If Type = 4723 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(5).LastIndexOf("\")
                    Domain = msgspl(5).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dopa = msgspl(13).LastIndexOf("\")
                    user = msgspl(13).Substring(dopa + 1).Trim()
                Catch ex As Exception

                End Try
                user = ""
                EventID = ""
            End If
            If Type = 4724 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(11).LastIndexOf("\")
                    Domain = msgspl(11).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                user = ""
                EventID = ""
            End If
            If Type = 4725 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(11).LastIndexOf("\")
                    Domain = msgspl(11).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                user = ""
                EventID = ""
            End If
            If Type = 4726 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(11).LastIndexOf("\")
                    Domain = msgspl(11).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                user = ""
                EventID = ""
            End If
            If Type = 4727 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(11).LastIndexOf("\")
                    Domain = msgspl(11).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                user = ""
                EventID = ""
            End If
            If Type = 4728 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(11).LastIndexOf("\")
                    Domain = msgspl(11).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                user = ""
                EventID = ""
            End If
            If Type = 4729 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(5).LastIndexOf("\")
                    Domain = msgspl(5).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dopa = msgspl(13).LastIndexOf("\")
                    user = msgspl(13).Substring(dopa + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    EventID = ""
                Catch ex As Exception

                End Try
            End If
            If Type = 4730 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(11).LastIndexOf("\")
                    Domain = msgspl(11).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                user = ""
                EventID = ""
            End If
            If Type = 4767 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(10).LastIndexOf("\")
                    User_SID = msgspl(10).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(11).LastIndexOf("\")
                    Domain = msgspl(11).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                user = ""
                EventID = ""
            End If
            If Type = 4625 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)
                Try
                    Dim domus = msgspl(12).LastIndexOf("\")
                    User_SID = msgspl(12).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(13).LastIndexOf("\")
                    Domain = msgspl(13).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim doip = msgspl(26).LastIndexOf("\")
                    User = msgspl(26).Substring(doip + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim doip = msgspl(8).LastIndexOf("\")
                    EventID = msgspl(8).Substring(doip + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    ' Like the 4624 path, this cuts at the first backslash, so "a\b\c.exe" gives
                    ' "b\c.exe".
                    Dim dopa = msgspl(30).IndexOf("\")
                    Path = msgspl(30).Substring(dopa + 1).Trim()
                Catch ex As Exception

                End Try
                If EventID.Length = 0 Then
                    'NTDOMAIN\NTUSER
                    Try
                        Dim domus = msgspl(12).LastIndexOf("\")
                        User_SID = msgspl(12).Substring(domus + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dodom = msgspl(13).LastIndexOf("\")
                        Domain = msgspl(13).Substring(dodom + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim doip = msgspl(23).LastIndexOf("\")
                        User = msgspl(23).Substring(doip + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim doip = msgspl(8).LastIndexOf("\")
                        EventID = msgspl(8).Substring(doip + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dopa = msgspl(22).IndexOf("\")
                        Path = msgspl(22).Substring(dopa + 1).Trim()
                    Catch ex As Exception

                    End Try
                End If
            End If
            If Type = 528 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(2).LastIndexOf("\")
                    User_SID = msgspl(2).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(4).LastIndexOf("\")
                    Domain = msgspl(4).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dopa = msgspl(14).LastIndexOf("\")
                    User = msgspl(14).Substring(dopa + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim doip = msgspl(8).LastIndexOf("\")
                    EventID = msgspl(8).Substring(doip + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dopa = msgspl(10).LastIndexOf("\")
                    ' This path uses LastIndexOf, so only the last segment survives: "a\b\c.exe"
                    ' gives "c.exe".
                    Path = msgspl(10).Substring(dopa + 1).Trim()
                Catch ex As Exception

                End Try
                If User.Length = 0 Then
                    'NTDOMAIN\NTUSER
                    Try
                        Dim domus = msgspl(2).LastIndexOf("\")
                        User_SID = msgspl(2).Substring(domus + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dodom = msgspl(4).LastIndexOf("\")
                        Domain = msgspl(4).Substring(dodom + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dopa = msgspl(14).LastIndexOf("\")
                        User = msgspl(14).Substring(dopa + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim doip = msgspl(8).LastIndexOf("\")
                        EventID = msgspl(8).Substring(doip + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dopa = msgspl(22).IndexOf("\")
                        Path = msgspl(22).Substring(dopa + 1).Trim()
                    Catch ex As Exception

                    End Try
                End If
            End If
            If Type = 529 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(4).LastIndexOf("\")
                    User_SID = msgspl(4).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(6).LastIndexOf("\")
                    Domain = msgspl(6).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dopa = msgspl(14).LastIndexOf("\")
                    User = msgspl(14).Substring(dopa + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim doip = msgspl(8).LastIndexOf("\")
                    EventID = msgspl(8).Substring(doip + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dopa = msgspl(10).LastIndexOf("\")
                    Path = msgspl(10).Substring(dopa + 1).Trim()
                Catch ex As Exception

                End Try
                If User.Length = 0 Then
                    'NTDOMAIN\NTUSER
                    Try
                        Dim domus = msgspl(2).LastIndexOf("\")
                        User_SID = msgspl(2).Substring(domus + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dodom = msgspl(4).LastIndexOf("\")
                        Domain = msgspl(4).Substring(dodom + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dopa = msgspl(14).LastIndexOf("\")
                        User = msgspl(14).Substring(dopa + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim doip = msgspl(8).LastIndexOf("\")
                        EventID = msgspl(8).Substring(doip + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dopa = msgspl(10).LastIndexOf("\")
                        Path = msgspl(10).Substring(dopa + 1).Trim()
                    Catch ex As Exception

                    End Try
                End If
            End If
            If Type = 644 Then
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)
                Try
                    Dim domus = msgspl(2).LastIndexOf("\")
                    User_SID = msgspl(2).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(4).LastIndexOf("\")
                    Domain = msgspl(4).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim doip = msgspl(28).LastIndexOf("\")
                    User = msgspl(28).Substring(doip + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim doip = msgspl(8).LastIndexOf("\")
                    EventID = msgspl(8).Substring(doip + 1).Trim()
                Catch ex As Exception

                End Try
                If User.Length = 0 Then
                    'NTDOMAIN\NTUSER
                    Try
                        Dim domus = msgspl(2).LastIndexOf("\")
                        User_SID = msgspl(2).Substring(domus + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim dodom = msgspl(4).LastIndexOf("\")
                        Domain = msgspl(4).Substring(dodom + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim doip = msgspl(14).LastIndexOf("\")
                        User = msgspl(14).Substring(doip + 1).Trim()
                    Catch ex As Exception

                    End Try
                    Try
                        Dim doip = msgspl(8).LastIndexOf("\")
                        EventID = msgspl(8).Substring(doip + 1).Trim()
                    Catch ex As Exception

                    End Try
                End If
            End If
            If Trim(Type) = 4647 Then
                'User initiated log off
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim dodom = msgspl(4).LastIndexOf("\")
                    User_SID = msgspl(4).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dousr = msgspl(5).LastIndexOf("\")
                    Domain = msgspl(5).Substring(dousr + 1).Trim()
                Catch ex As Exception

                End Try
            End If
            If Trim(Type) = 538 Then
                'User Initiated Logout
                Dim msgspl = AES.AES_Decrypt(Message, pippa).Split(vbCr)

                Try
                    Dim domus = msgspl(2).LastIndexOf("\")
                    User_SID = msgspl(2).Substring(domus + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dodom = msgspl(4).LastIndexOf("\")
                    Domain = msgspl(4).Substring(dodom + 1).Trim()
                Catch ex As Exception

                End Try
                Try
                    Dim dousr = msgspl(8).LastIndexOf("\")
                    EventID = msgspl(8).Substring(dousr + 1).Trim()
                Catch ex As Exception

                End Try
            End If
            ' A path containing QueryComputerName is cut to its last backslash segment, so
            ' "X\dir\app.exe" becomes "app.exe". Other paths keep the form produced by their
            ' branch. A path with no backslash splits into one element and stays the same.
            If Path.Contains(QueryComputerName) Then
                Dim spss = Path.Split("\")
                Path = spss(spss.Length - 1)
            End If
            ' CInt converts Data before the date conversion. Fractional values are rounded, and
            ' values outside the Integer range throw OverflowException, which is not caught.
            ' Message is stored as received, still encrypted, and Data is passed both as given and
            ' as a date. Type is passed as its text, for example "4624".
            Dim tmpEV As New Evento(Computername, Type, EventID, Kind, User_SID, Domain, Path, user, Message, Data, ManagementDate.EpochToDateTime(CInt(Data)), 0)
            Return tmpEV
        Else
            ' This is reached only when the code part is empty after Trim, for example Type_tmp
            ' "A_" or "A_   ". In that case nothing is decrypted and no record is built.
            Return Nothing
        End If
    End Function

End Class
