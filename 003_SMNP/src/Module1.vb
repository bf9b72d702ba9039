' Runs an endless polling service that inventories hosts on stored IPv4 ranges and saves the
' results through a shared Database instance. Main builds a passphrase, decrypts the stored
' subscription key with it, checks that key against a web endpoint and picks the SQL backend from
' the config. It then loops: reload MIB overrides, call ScanTimer_Tick, sleep. For each address,
' ScanTimer_Tick pings the host and, when a stored credential's host entries match, logs in over
' SSH, runs inventory commands in one interactive shell and hands the captured text to the Parse
' functions, whose results go to the Database. It then probes the host over SNMP through
' ScanHostSmnp. Module fields such as pippa, Key, config, ActiveDatabase, p and poller_occupato
' are shared by all these steps.
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Timers
Imports CommonLibrary
Imports CommonLibrary.ITAssetTool.DataType
Imports CommonLibrary.Logger
Imports Lextm.SharpSnmpLib
Imports Lextm.SharpSnmpLib.Messaging
Imports Lextm.SharpSnmpLib.Security
Imports Localization
Imports Renci.SshNet
Imports Renci.SshNet.Common
Imports SnmpSharpNet

Module Module1
    ''' <summary>
    ''' Result of the latest VerificaKey call. While it is False, Main skips loading ListOfMIB and
    ''' waits an hour before each pass, and ScanTimer_Tick re-checks it at the start of every pass.
    ''' </summary>
    Dim SUBSRIPTION_ACTIVE As Boolean
    ''' <summary>
    ''' Shared data store that every Add, Get and Update call in the scan goes through. Main,
    ''' Parselscpu, Parsedpkg and VerificaKey all reassign it through Database.GetInstance, so the
    ''' instance can change in the middle of a host's inventory.
    ''' </summary>
    Public ActiveDatabase As Database
    ''' <summary>
    ''' Singleton read before ActiveDatabase exists, so the encrypted key and SQL credentials can be
    ''' read before the backend is chosen; Parselscpu and Parsedpkg read it again.
    ''' </summary>
    Dim dbpw As DatabasePassword
    Public config As IATConfig

    ''' <summary>
    ''' Vendor and type OID overrides that OverrideMibOID iterates. Main loads them only when the
    ''' subscription is active, and they must be loaded before ScanHostSmnp asks for any override.
    ''' </summary>
    Private ListOfMIB As List(Of MIB)
    ''' <summary>
    ''' Passphrase that decypher builds once in Main. It is the AES key for config.KEY, stored
    ''' credentials, user names and SNMP communities, so every decrypt in the module depends on Main
    ''' having set it first.
    ''' </summary>
    Private pippa As String
    Public Encryptor As New AES_Encryptor
    Private ScanTimer As New Timers.Timer()
    ''' <summary>
    ''' Decrypted key text handed to VerificaKey; Main overwrites the initial value before any scan
    ''' runs.
    ''' </summary>
    Public Key As String = StringTable.GetString0()
    ''' <summary>
    ''' Set to True only when the key check passes and both SQLUser and SQLPassword are non-empty.
    ''' Nothing in this module sets it back to False, so once True it stays True for the life of the
    ''' process.
    ''' </summary>
    Public Is_MSSQL As Boolean = False

    ''' <summary>
    ''' Appended as the last piece of the assembled text just before decypher produces pippa.
    ''' </summary>
    Dim tocco As String = StringTable.GetString1()
    ''' <summary>
    ''' Password that HandleKeyEvent returns to keyboard-interactive prompts. ScanTimer_Tick sets it
    ''' to the current credential's password before connecting and clears it after the host and
    ''' after the SSH phase for an address.
    ''' </summary>
    Dim p As String = StringTable.GetString0()

    ''' <summary>
    ''' Re-entrancy guard. ScanTimer_Tick scans only when it is False, sets it to True for the
    ''' duration of the pass and clears it in Finally, so an exception during a pass cannot leave it
    ''' stuck.
    ''' </summary>
    Dim poller_occupato As Boolean = False


    ''' <summary>
    ''' Swaps one token for another in the text form of var. If the text contains GetString2, every
    ''' occurrence becomes GetString3; otherwise every GetString3 becomes GetString2. var is
    ''' untyped, so any object is accepted and converted with ToString before the test.
    ''' </summary>
    Function rombo(var) As String
        If var.ToString.Contains(StringTable.GetString2()) Then
            var = var.ToString.Replace(StringTable.GetString2(), StringTable.GetString3())
        Else
            var = var.ToString.Replace(StringTable.GetString3(), StringTable.GetString2())
        End If
        Return var
    End Function
    ''' <summary>
    ''' Splits the text on the letter 'o' and returns the piece at index (numero + 2) / 2. The
    ''' division is floating point, and the index is rounded to even on conversion: numero = 1 gives
    ''' 3 / 2 = 1.5, which rounds to index 2, and numero = 9 gives 11 / 2 = 5.5, which rounds to 6.
    ''' An index past the last piece throws IndexOutOfRangeException.
    ''' </summary>
    Function cerchio(var, numero) As String
        Dim arr = var.ToString.Split("o"c)
        Dim numero_float As Integer = numero + 2
        Return arr(numero_float / 2)
    End Function

    ''' <summary>
    ''' Joins its inputs with the separator GetString4. It starts from var1 and adds the separator
    ''' and var2 when var3 differs from var1. It then adds GetString5 when var1 equals var2, or the
    ''' separator and var3 otherwise, and a separator always ends the result. With 'a','b','c' the
    ''' result is a, sep, b, sep, c, sep. With all three equal to 'a' it is a, GetString5, sep.
    ''' </summary>
    Function linea(var1, var2, var3) As String
        Dim ritornovar As String = var1
        If var3 <> var1 Then ritornovar = ritornovar + StringTable.GetString4() + var2
        ' Both halves make the same comparison, so only var1 = var2 decides which branch runs.
        If (var2 = var1 And var1 = var2) Then

            ritornovar = ritornovar + StringTable.GetString5()

        Else

            ritornovar = ritornovar + StringTable.GetString4() + var3

        End If

        Return ritornovar + StringTable.GetString4()
    End Function

    ''' <summary>
    ''' Applies rombo, then shifts every character by one code point: odd 1-based positions move up
    ''' by one and even positions move down by one. Two boundary results are replaced by fixed
    ''' strings: an even-position character whose shifted code would be 47 becomes GetString3, and
    ''' an odd-position one whose shifted code would be 58 becomes GetString6. For example, 'AB'
    ''' after rombo becomes 'BA', since A (65) rises to 66 and B (66) falls to 65.
    ''' </summary>
    Function decypher(to_cypher As String) As String
        to_cypher = rombo(to_cypher)

        Dim cypher As String = StringTable.GetString0()
        For i = 1 To Len(to_cypher)
            ' Int(i / 2) = i / 2 holds only for even i, so the branches alternate starting with
            ' the odd branch at i = 1.
            If Int(i / 2) = i / 2 Then
                If Asc(Mid(to_cypher, i, 1)) - 1 = 47 Then
                    cypher = cypher + StringTable.GetString3()
                Else
                    cypher = cypher + Chr(Asc(Mid(to_cypher, i, 1)) - 1)
                End If
            Else
                If Asc(Mid(to_cypher, i, 1)) + 1 = 58 Then
                    cypher = cypher + StringTable.GetString6()
                Else
                    cypher = cypher + Chr(Asc(Mid(to_cypher, i, 1)) + 1)
                End If
            End If

        Next
        Return cypher
    End Function

    ''' <summary>
    ''' Entry point. Setup reads the config twice: first through dbpw to learn whether SQL Server
    ''' should be used, then through the chosen ActiveDatabase, whose config replaces the first and
    ''' sets logging. Once execution reaches label 20, both the normal path and the Catch jump back
    ''' to it, so Main never leaves that loop.
    ''' </summary>
    Sub Main()

        ' Changes the thread culture, which governs the later culture-sensitive conversions done
        ' by CDbl, IsNumeric, Val and CDate on command output.
        Call My.Application.ChangeCulture(StringTable.GetString7())
        dbpw = DatabasePassword.[GetInstance]()
        ' The passphrase is assembled in fixed steps. A piece of GetString8 chosen by cerchio is
        ' wrapped in GetString9 and combined with GetString10 and GetString11 through linea and
        ' rombo. Another cerchio piece and GetString9 are appended, then tocco, before decypher.
        ' Changing any step or its order changes pippa and makes every stored secret
        ' undecryptable.
        Dim vattelapesca As String = cerchio(StringTable.GetString8(), 1)

        Dim topolino As String = StringTable.GetString9() + vattelapesca + StringTable.GetString9()
        Dim hashcode As String = rombo(linea(StringTable.GetString10(), topolino, StringTable.GetString11()))

        vattelapesca = cerchio(StringTable.GetString12(), 9)
        Dim pluto As String = hashcode + vattelapesca + StringTable.GetString9()
        pippa = decypher(pluto & tocco)


        Try

            ' Brings the dbpw schema up to the version it reports before reading the config from
            ' it.
            dbpw.UpdateDB(dbpw.GetDbVersion())

            config = dbpw.GetConfig()

            ' Decrypts and checks the key against the dbpw config so Is_MSSQL is known before
            ' ActiveDatabase is created. Any exception here is swallowed and leaves Is_MSSQL at
            ' its previous value.
            Key = Encryptor.AES_Decrypt(config.KEY, pippa)
            SUBSRIPTION_ACTIVE = VerificaKey(Key, True)

            If SUBSRIPTION_ACTIVE Then
                ' And, not AndAlso, so both Length calls always run; a Nothing user or password
                ' throws and is absorbed by the enclosing Try.
                If config.SQLUser.Length > 0 And config.SQLPassword.Length > 0 Then
                    Is_MSSQL = True
                End If
            End If
        Catch ex As Exception

        End Try

        ' Created outside any Try, so a failure here or in UpdateDB ends Main. The backend type
        ' follows Is_MSSQL as left by the block above.
        ActiveDatabase = Database.GetInstance(Is_MSSQL, config)

        ActiveDatabase.UpdateDB(ActiveDatabase.GetDbVersion())

        Try
            ' The active backend's config replaces the dbpw one from here on; the logging level
            ' and log type are taken from this copy.
            config = ActiveDatabase.GetConfig()
            SetLogLevel(config.ErrorLevel)
            SetTypeLog(config.RegistryLog)

        Catch ex As Exception
            Console.WriteLine(StringTable.GetString13() & ex.Message)
        End Try

        Try

            ' Key decryption and verification run again against the new config, so the
            ' subscription state reflects the key stored in the active backend.
            Key = Encryptor.AES_Decrypt(config.KEY, pippa)

            SUBSRIPTION_ACTIVE = VerificaKey(Key, True)

            If SUBSRIPTION_ACTIVE Then
                Console.WriteLine(Now & StringTable.GetString14())

                Try

                    ' A failing log write is ignored so it cannot undo the successful check above.
                    Call Log(ErrorLevel.Success, StringTable.GetString15())
                Catch ex As Exception

                End Try

                If config.SQLUser.Length > 0 And config.SQLPassword.Length > 0 Then
                    Is_MSSQL = True

                End If

            Else
                Console.WriteLine(StringTable.GetString16())

            End If

        Catch ex As Exception

        End Try



20:


        ' Label 20 starts the polling loop. Each iteration reloads ListOfMIB when active, runs one
        ' scan pass and then sleeps Pooling_minutes. An exception prints a message and jumps
        ' straight back to the label, skipping the sleep.
        Try

            If SUBSRIPTION_ACTIVE = True Then
                ListOfMIB = ActiveDatabase.GetMIB()

            Else
                Console.WriteLine(StringTable.GetString16())


                ' While inactive, the loop waits an hour and then still calls ScanTimer_Tick,
                ' which repeats the key check itself and stops there if the key is still invalid.
                Thread.Sleep(TimeSpan.FromHours(1))

            End If

            ' config is passed explicitly and shadows the module field inside ScanTimer_Tick;
            ' sender and event args are Nothing because no timer raises this call.
            ScanTimer_Tick(Nothing, Nothing, config)
            Console.WriteLine(StringTable.GetString17())

            ' A Pooling_minutes of zero gives no pause between passes.
            Thread.Sleep(TimeSpan.FromMinutes(config.Pooling_minutes))
            GoTo 20

        Catch ex As Exception
            Console.WriteLine(StringTable.GetString18() & ex.Message)
            GoTo 20


        End Try

    End Sub

    Private Function ToAddr(address As Long) As String
        Return Net.IPAddress.Parse(address.ToString()).ToString()
    End Function

    ''' <summary>
    ''' Answers keyboard-interactive prompts during SSH login. Any prompt whose text contains
    ''' GetString19, compared case-insensitively, receives the module field p, so p must hold the
    ''' right password before Connect is called. Other prompts get no response.
    ''' </summary>
    Private Sub HandleKeyEvent(sender As Object, e As AuthenticationPromptEventArgs)
        For Each prompt As AuthenticationPrompt In e.Prompts

            If prompt.Request.IndexOf(StringTable.GetString19(), System.StringComparison.InvariantCultureIgnoreCase) <> -1 Then

                prompt.Response = p
            End If
        Next
    End Sub


    ''' <summary>
    ''' Collects shell output for a fixed ten-second window, sleeping 100 ms whenever no data is
    ''' waiting. It does not stop early when output ends, so every call costs about ten seconds.
    ''' Output that arrives after the window stays in the stream and is returned by the next
    ''' ReadStream on the same stream.
    ''' </summary>
    Private Function ReadStream(shellStream As ShellStream) As String
        ' New Byte(1024) allocates 1025 bytes, because the VB array bound is inclusive; each read
        ' can return up to that many bytes.
        Dim buffer As Byte() = New Byte(1024) {}
        Dim sb As New StringBuilder()
        Dim timeout As DateTime = DateTime.Now.AddSeconds(10) ' Timeout di 10 secondi

        Dim read As Integer
        Do
            ' Verifica se ci sono dati da leggere
            If shellStream.DataAvailable Then
                read = shellStream.Read(buffer, 0, buffer.Length)
                sb.Append(Encoding.UTF8.GetString(buffer, 0, read))
            Else
                ' Se non ci sono dati, attendi qualche millisecondo prima di continuare
                Thread.Sleep(100)
            End If
        Loop While DateTime.Now <= timeout ' Condizione di uscita, usciamo quando il timeout è passato


        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds a Computer record from the combined output of several commands. It scans the lines
    ''' once with a section marker, atomica: heading lines switch atomica to a section value, and
    ''' field lines are accepted only while the matching section is current. Fields never matched
    ''' keep their GetString20 default. Uptime is parsed with the same exact format the caller has
    ''' already checked.
    ''' </summary>
    Private Function ParselshwComputer(stringa As String, user As String, data As Integer, UptimeT As String)
        Dim VersioneOS As String
        Dim Computer_description As String = StringTable.GetString20()
        Dim Computer_Naming As String = StringTable.GetString20()

        Dim Cpu_Number_Of_Processors As String
        Dim Cpu_Max_Clock_Speed As String
        ' ParseExact throws FormatException when UptimeT does not match GetString173; the caller
        ' runs the same check first, so a bad value stops the host there instead.
        Dim Uptime As TimeSpan = TimeSpan.ParseExact(UptimeT, StringTable.GetString173(), Nothing)
        Dim Cpu_Current_Clock_Speed As String
        Dim Cpu_Name As String
        Dim Cpu_Level As String
        Dim Computer_os As String = StringTable.GetString20()

        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)
        ' PulisciArray removes empty pieces, so righe(current - 1) and righe(current + 1) refer to
        ' the neighbouring non-empty lines, not the raw ones.
        righe = PulisciArray(righe)
        Dim current As Integer = 0
        Dim atomica As String = StringTable.GetString21()

        For Each riga As String In righe

            If riga.Contains(StringTable.GetString22()) And atomica = StringTable.GetString21() Then
                ' The OS version is taken from the line before the matching line, not from the
                ' matching line itself.
                VersioneOS = righe(current - 1)

            End If

            If riga.ToLower.Contains(StringTable.GetString23()) And atomica = StringTable.GetString21() Then
                ' Split(':')(1) keeps only the text between the first and second colon, so a value
                ' that contains a colon is cut at that colon.
                VersioneOS = riga.Split(":"c)(1)

            End If

            If riga.Contains(StringTable.GetString24()) And atomica = StringTable.GetString21() Then
                Computer_description = riga.Split(":"c)(1)

            End If

            If riga.Contains(StringTable.GetString25()) And atomica = StringTable.GetString21() Then
                Computer_os = riga.Split(":"c)(1)

            End If

            If riga.Contains(StringTable.GetString26()) Or riga.Contains(StringTable.GetString27()) Then
                ' Inside CStr the = compares rather than assigns. It compares the current
                ' Cpu_Number_Of_Processors with the text after the colon and turns the resulting
                ' Boolean into 'True' or 'False', which is matched against GetString28. The field
                ' then gets GetString29 or GetString30.
                If CStr(Cpu_Number_Of_Processors = riga.Split(":"c)(1)) = StringTable.GetString28() Then
                    Cpu_Number_Of_Processors = StringTable.GetString29()
                Else
                    Cpu_Number_Of_Processors = StringTable.GetString30()
                End If

            End If

            ' A section change takes effect for the tests that follow on the same line, so one
            ' line can both switch atomica and be read as a field of the new section.
            If riga.Contains(StringTable.GetString31()) Then
                atomica = StringTable.GetString20()

            End If

            If riga.Contains(StringTable.GetString32()) Then
                atomica = StringTable.GetString33()

            End If

            If riga.Contains(StringTable.GetString34()) And atomica = StringTable.GetString33() Then
                Cpu_Current_Clock_Speed = riga.Split(":"c)(1)

            End If

            If riga.Contains(StringTable.GetString35()) And atomica = StringTable.GetString33() Then
                Cpu_Name = riga.Split(":"c)(1)

            End If

            If riga.Contains(StringTable.GetString36()) And atomica = StringTable.GetString33() Then
                Cpu_Level = riga.Split(":"c)(1)

            End If

            If riga.Contains(StringTable.GetString37()) Then
                atomica = StringTable.GetString38()
            End If

            If (riga.Contains(StringTable.GetString39()) Or riga.Contains(StringTable.GetString40())) And atomica = StringTable.GetString38() Then
                ' Drops the last three characters of the value, then multiplies by 1024. For
                ' example, ' 3.5abc' becomes 3.5 × 1024 = 3584 under a culture that uses '.' as
                ' the decimal separator. The result is stored as text because the variable is a
                ' String.
                Cpu_Max_Clock_Speed = CDbl(riga.Split(":"c)(1).Remove(riga.Split(":"c)(1).Length - 3)) * 1024

            End If

            If riga.Contains(StringTable.GetString41()) Then
                atomica = StringTable.GetString42()
            End If

            If riga.Contains(StringTable.GetString43()) And atomica = StringTable.GetString42() Then
                Dim Video_Ram As String = righe(current - 1).Split(":"c)(1) & StringTable.GetString44() & riga.Split(":"c)(1)
                Dim Video_Name As String = righe(current + 1).Split(":"c)(1)
            End If

            If riga.Contains(StringTable.GetString45()) Then
                atomica = StringTable.GetString46()
            End If

            If riga.Contains(StringTable.GetString24()) And atomica = StringTable.GetString47() Then
                Dim Net_Label As String = riga.Split(":"c)(1)
            End If

            If riga.Contains(StringTable.GetString39()) And atomica = StringTable.GetString47() Then
                Dim Net_Size As String = riga.Split(":"c)(1)
            End If

            ' Three different headings all select the same section value, GetString49, so any of
            ' them enables the description, naming and OS fields below.
            If riga.Contains(StringTable.GetString48()) Then
                atomica = StringTable.GetString49()
            End If

            If riga.Contains(StringTable.GetString50()) Then
                atomica = StringTable.GetString49()
            End If

            If riga.Contains(StringTable.GetString51()) Then
                atomica = StringTable.GetString49()
            End If

            If riga.Contains(StringTable.GetString52()) And atomica = StringTable.GetString49() Then
                Computer_description = riga.Split(":"c)(1)

            End If

            If riga.Contains(StringTable.GetString53()) And atomica = StringTable.GetString49() Then
                Computer_Naming = riga.Split(":"c)(1)
            End If

            ' The OS from this section is used only when the earlier GetString25 line left
            ' Computer_os at its default.
            If riga.Contains(StringTable.GetString54()) And atomica = StringTable.GetString49() And Computer_os = StringTable.GetString20() Then
                Computer_os = riga.Split(":"c)(1)
            End If

            current = current + 1
        Next

        ' Trim is called on VersioneOS directly, so a version line must have been found. Several
        ' constructor arguments are fixed placeholders, and the caller then overwrites the three
        ' CPU clock and name fields with BIOS values.
        Return New Computer(VersioneOS.Trim.ToUpper, user, Computer_description, Computer_Naming, Cpu_Number_Of_Processors, Cpu_Max_Clock_Speed, Computer_os, True, StringTable.GetString55(), StringTable.GetString55(), StringTable.GetString55(), StringTable.GetString55(), StringTable.GetString0(), StringTable.GetString0(), data, -1, StringTable.GetString56(), StringTable.GetString55(), -1, -1, Cpu_Current_Clock_Speed, Cpu_Name, Cpu_Level, False, Uptime)
    End Function


    ''' <summary>
    ''' Extracts one video adapter. After the GetString41 heading sets the section, RAM is the
    ''' previous line's value, then GetString44, then the current line's value. The name is the
    ''' third '='-separated field up to the first space. Later matches overwrite earlier ones, and
    ''' the timestamp is the current Unix time.
    ''' </summary>
    Private Function ParselshwVGA(stringa As String, Id_Computer As String)
        Dim nome As String = StringTable.GetString20()
        Dim RAM As String = StringTable.GetString20()
        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)

        Dim righe() As String

        righe = stringa.Split(ControlChars.Cr)
        Dim current As Integer = 0
        Dim atomica As String = StringTable.GetString21()
        For Each riga As String In righe
            If riga.Contains(StringTable.GetString41()) Then
                atomica = StringTable.GetString42()
            End If
            If riga.Contains(StringTable.GetString43()) And atomica = StringTable.GetString42() Then
                RAM = righe(current - 1).Split(":"c)(1) & StringTable.GetString44() & riga.Split(":"c)(1)

            End If

            If riga.Contains(StringTable.GetString57()) And atomica = StringTable.GetString42() Then
                ' righe(current) is the same line as riga; the line needs at least two '='
                ' characters or the index throws.
                nome = righe(current).Split("="c)(2).Split(" "c)(0)

            End If
            current = current + 1
        Next
        Return New Video(Id_Computer, RAM, 0, nome, StringTable.GetString20(), thetime)
    End Function

    ''' <summary>
    ''' Normalises a size string to a Double. GetString58 is checked first and simply removed.
    ''' GetString59 values are rounded to two decimals. GetString61 values are multiplied by 1024,
    ''' so '1.5' with that token gives 1536. Non-numeric text gives 0, and bare numbers pass
    ''' through. When the remainder after a GetString59 or GetString61 token does not parse, it
    ''' throws with GetString60.
    ''' </summary>
    Public Function ConvertToMB(value As String) As Double
        If value.Contains(StringTable.GetString58()) Then
            value = value.Replace(StringTable.GetString58(), StringTable.GetString0())
            Return CDbl(value)
        Else
            If value.Contains(StringTable.GetString59()) Then
                Dim mbValue As Double
                If Double.TryParse(value.Replace(StringTable.GetString59(), StringTable.GetString0()), mbValue) Then

                    Return Math.Round(mbValue, 2)

                Else
                    Throw New Exception(StringTable.GetString60())
                End If
            ElseIf value.Contains(StringTable.GetString61()) Then
                Dim gbValue As Double
                If Double.TryParse(value.Replace(StringTable.GetString61(), StringTable.GetString0()), gbValue) Then
                    Return Math.Round(gbValue * 1024, 2)
                Else
                    Throw New Exception(StringTable.GetString60())
                End If
            ElseIf Not IsNumeric(value) Then
                Return 0.0
            Else
                ' Se il valore non è in MB o GB, restituisci il valore originale
                Return CDbl(value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Turns tabular output into Disk records. Lines matching several tokens, shorter than 8
    ''' characters, or containing GetString66 or GetString67 are skipped. Spaces are collapsed in
    ''' each remaining row, which is then split on GetString44. Column 6 and column 1 form the name,
    ''' and columns 2 and 3 give size and free space through ConvertToMB. A kept row with fewer than
    ''' seven columns throws IndexOutOfRangeException to the caller.
    ''' </summary>
    Private Function ParseDisK(stringa As String, Id_Computer As String)

        Dim Nome_disco As String = StringTable.GetString20()
        Dim dimensione_disco As String = StringTable.GetString20()
        Dim spazio_libero_disco As String = StringTable.GetString20()
        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)
        Dim righe() As String

        righe = stringa.Split(ControlChars.Cr)
        Dim current As Integer = 0


        Dim Dischi As New List(Of Disk)

        For Each riga As String In righe
            ' Lowercasing before the first four tests makes them case-insensitive; the last two
            ' tests are case-sensitive.
            If riga.ToLower.Contains(StringTable.GetString62()) Or riga.ToLower.Contains(StringTable.GetString63()) Or riga.ToLower.Contains(StringTable.GetString64()) Or riga.ToLower.Contains(StringTable.GetString65()) Or riga.Length < 8 Or riga.Contains(StringTable.GetString66()) Or riga.Contains(StringTable.GetString67()) Then
                current = current + 1
                Continue For
            End If
            riga = ReplaceMultipleSpacesWithSingle(riga.Replace(StringTable.GetString68(), StringTable.GetString0()))

            riga = riga.TrimEnd()


            ' Rows ending with GetString69 or GetString70 are dropped before splitting.
            If riga.EndsWith(StringTable.GetString69()) Or riga.EndsWith(StringTable.GetString70()) Then
                Continue For

            End If


            Dim elementi As String() = Split(riga, StringTable.GetString44())
            Nome_disco = elementi(6) + StringTable.GetString71() + elementi(1)
            ' ConvertToMB returns a Double, but the variables are Strings, so the test below
            ' compares the text form of the numbers.
            dimensione_disco = ConvertToMB(elementi(2))

            spazio_libero_disco = ConvertToMB(elementi(3))

            ' A row is kept only when all three values differ from GetString20 and the size text
            ' differs from GetString6. The values are then reset so the next row cannot reuse
            ' them.
            If Nome_disco <> StringTable.GetString20() And dimensione_disco <> StringTable.GetString20() And spazio_libero_disco <> StringTable.GetString20() And dimensione_disco <> StringTable.GetString6() Then
                Dim dis As New Disk(Id_Computer, Escape(Nome_disco), dimensione_disco, spazio_libero_disco, thetime)
                Dischi.Add(dis)
                Nome_disco = StringTable.GetString20()
                dimensione_disco = StringTable.GetString20()
                spazio_libero_disco = StringTable.GetString20()
            End If
            current = current + 1
        Next

        Return Dischi
    End Function

    ''' <summary>
    ''' Shifts an all-ones 64-bit value left by 32 − prefix and reads its low 32 bits as four
    ''' octets. For prefix 24 the shift is 8, the low bits are 0xFFFFFF00 and the result is 255,
    ''' 255, 255, 0. Prefix 0 shifts by 32 and gives four zeros; prefix 32 shifts by 0 and gives
    ''' four 255s. Values outside 0–32 throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Function ConvertPrefixToSubnetMask(ByVal prefix As Integer) As String
        ' Assicurati che il prefisso sia valido (tra 0 e 32 per IPv4)
        If prefix < 0 OrElse prefix > 32 Then
            Throw New ArgumentOutOfRangeException(StringTable.GetString72())
        End If

        ' Calcola la maschera di sottorete in formato numerico
        Dim subnetMaskNumeric As Long = (&HFFFFFFFFFFFFFFFFL << (32 - prefix)) And &HFFFFFFFFFFFFFFFFL

        ' Converti la maschera numerica in una stringa di notazione decimale puntata
        Dim firstOctet As Integer = CInt((subnetMaskNumeric >> 24) And &HFFL)
        Dim secondOctet As Integer = CInt((subnetMaskNumeric >> 16) And &HFFL)
        Dim thirdOctet As Integer = CInt((subnetMaskNumeric >> 8) And &HFFL)
        Dim fourthOctet As Integer = CInt(subnetMaskNumeric And &HFFL)

        ' Costruisci e restituisci la maschera di sottorete in notazione decimale puntata
        Return String.Format(StringTable.GetString73(), firstOctet, secondOctet, thirdOctet, fourthOctet)
    End Function

    ''' <summary>
    ''' Collects one adapter at a time from labelled lines. It emits a Network record as soon as
    ''' name, address, gateway, MAC and subnet have all been seen, then clears them. Fields carry
    ''' over between adapters until all five are set, so an adapter without a gateway line is
    ''' completed by values from the lines that follow. The GetString75 line supplies both the
    ''' address before '/' and the prefix after it.
    ''' </summary>
    Private Function ParseNetwork(stringa As String, Id_Computer As String)
        Dim Name As String = StringTable.GetString20()
        Dim IPAddress As String = StringTable.GetString20()
        Dim IPSubnet As String = StringTable.GetString20()
        Dim DefaultIPGateway As String = StringTable.GetString20()
        Dim DnsServer As String = StringTable.GetString20()

        Dim MACAddress As String = StringTable.GetString20()
        Dim NetworkAdapters As New List(Of Network)
        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)

        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)
        Dim current As Integer = 0

        For Each riga As String In righe
            If riga.Contains(StringTable.GetString74()) Then
                Name = Escape(righe(current).Split(":"c)(1))
            End If
            If riga.Contains(StringTable.GetString75()) Then
                IPAddress = righe(current).Split(":"c)(1).Split("/"c)(0)

            End If

            If riga.Contains(StringTable.GetString76()) Then
                DefaultIPGateway = righe(current).Split(":"c)(1)

            End If

            If riga.Contains(StringTable.GetString77()) Then
                ' The MAC is rebuilt from pieces 1 to 6 of the colon split, joined with
                ' GetString78, so the line needs at least six colons or the index throws.
                MACAddress = righe(current).Split(":"c)(1) & StringTable.GetString78() & righe(current).Split(":"c)(2) & StringTable.GetString78() & righe(current).Split(":"c)(3) & StringTable.GetString78() & righe(current).Split(":"c)(4) & StringTable.GetString78() & righe(current).Split(":"c)(5) & StringTable.GetString78() & righe(current).Split(":"c)(6)

            End If


            If riga.Contains(StringTable.GetString75()) Then
                ' The text after '/' is converted implicitly to the Integer parameter. Non-numeric
                ' text throws InvalidCastException, and a number outside 0–32 throws
                ' ArgumentOutOfRangeException.
                IPSubnet = ConvertPrefixToSubnetMask(righe(current).Split(":"c)(1).Split("/"c)(1))

            End If

            If IPAddress <> StringTable.GetString20() And Name <> StringTable.GetString20() And DefaultIPGateway <> StringTable.GetString20() And MACAddress <> StringTable.GetString20() And IPSubnet <> StringTable.GetString20() Then
                ' DnsServer is never filled by this loop, so its GetString20 default is stored for
                ' every adapter.
                Dim ni As New Network(Escape(Name), StringTable.GetString79(), StringTable.GetString55(), Escape(IPAddress), Escape(IPSubnet), Escape(DefaultIPGateway), Escape(DnsServer), Escape(MACAddress))

                NetworkAdapters.Add(ni)

                Name = StringTable.GetString20()
                IPAddress = StringTable.GetString20()
                IPSubnet = StringTable.GetString20()
                DefaultIPGateway = StringTable.GetString20()
                DnsServer = StringTable.GetString20()
                MACAddress = StringTable.GetString20()
            End If

            current = current + 1
        Next
        Return NetworkAdapters
    End Function
    ''' <summary>
    ''' Replaces each control character with GetString44, then collapses runs matched by GetString80
    ''' into GetString44 and trims both ends.
    ''' </summary>
    Function CleanString(str As String) As String
        Dim cleanedStr As String = StringTable.GetString0()

        For Each c As Char In str
            If Char.IsControl(c) Then
                ' Rimuovi il carattere di controllo
                cleanedStr += StringTable.GetString44()
            Else
                ' Mantieni il carattere leggibile
                cleanedStr += c
            End If
        Next

        ' Rimuovi eventuali spazi multipli rimasti dopo la rimozione
        cleanedStr = Regex.Replace(cleanedStr, StringTable.GetString80(), StringTable.GetString44())

        ' Rimuovi gli spazi all'inizio e alla fine della stringa
        cleanedStr = cleanedStr.Trim()

        Return cleanedStr
    End Function
    ''' <summary>
    ''' Reads the caption, service-pack text and architecture from labelled lines, keeping the last
    ''' occurrence of each, with control characters removed. Other IATOperatingSystem fields are
    ''' placeholders, and the timestamp is the current Unix time.
    ''' </summary>
    Private Function ParselsOS(stringa As String, user As String)

        Dim os_caption As String = StringTable.GetString0()
        Dim os_csdversion As String = StringTable.GetString0()
        Dim os_architecture As String = StringTable.GetString0()
        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)
        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)
        Dim current As Integer = 0


        For Each riga As String In righe

            ' Nothing converts to 0 for an Integer, so this test skips empty lines.
            If riga.Length = Nothing Then
                Continue For
            End If

            If riga.Contains(StringTable.GetString81()) Then
                os_caption = RimuoviCaratteriControllo(riga).Replace(StringTable.GetString81(), StringTable.GetString0()).Trim
            End If
            If riga.Contains(StringTable.GetString82()) Then

                os_csdversion = RimuoviCaratteriControllo(riga.Split(":"c)(1))
            End If

            If riga.Contains(StringTable.GetString83()) Then
                os_architecture = RimuoviCaratteriControllo(riga.Split(":"c)(1))

            End If

            current = current + 1
        Next


        Return New IATOperatingSystem(0, os_caption, os_csdversion, StringTable.GetString0(), os_architecture, StringTable.GetString0(), thetime, -1)
    End Function

    ''' <summary>
    ''' Reads brand, version and date from the section opened by GetString32. It stops as soon as
    ''' all three are non-empty, so later matches cannot overwrite them. It tests the same tokens as
    ''' ParselshwComputer's CPU fields, but that function keeps the last match, while this one keeps
    ''' the first complete set.
    ''' </summary>
    Private Function ParselshwBios(stringa As String, user As String)

        Dim brand As String = StringTable.GetString0()
        Dim biosversione As String = StringTable.GetString0()
        Dim biosDate As String = StringTable.GetString0()
        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)
        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)
        Dim current As Integer = 0
        Dim atomica As String = StringTable.GetString21()
        For Each riga As String In righe
            If riga.Length = Nothing Then
                Continue For
            End If

            If riga.Contains(StringTable.GetString32()) Then
                atomica = StringTable.GetString33()
            End If
            If (riga.Contains(StringTable.GetString34()) Or riga.Contains(StringTable.GetString84())) And atomica = StringTable.GetString33() Then
                brand = riga.Split(":"c)(1)
            End If

            If riga.Contains(StringTable.GetString35()) And atomica = StringTable.GetString33() Then
                biosversione = riga.Split(":"c)(1)
            End If

            If riga.Contains(StringTable.GetString36()) And atomica = StringTable.GetString33() Then
                biosDate = riga.Split(":"c)(1)
            End If

            If biosDate.Length > 0 And biosversione.Length > 0 And brand.Length > 0 Then

                Exit For

            End If

            current = current + 1
        Next

        Return New BIOS(brand, biosversione, biosDate)
    End Function


    ''' <summary>
    ''' Keeps every character for which Char.IsControl is false, in order, and drops the rest,
    ''' including CR, LF and tab.
    ''' </summary>
    Public Function RimuoviCaratteriControllo(ByVal input As String) As String
        Dim output As String = StringTable.GetString0()

        For Each c As Char In input
            If Not Char.IsControl(c) Then
                output += c
            End If
        Next

        Return output
    End Function
    ''' <summary>
    ''' Returns the second-to-last CR-separated piece of the output, with every GetString44 and
    ''' every control character removed. Output with fewer than two pieces throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private Function ParseUptime(stringa As String, user As String)

        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)
        Return RimuoviCaratteriControllo(righe(righe.Length - 2).Replace(StringTable.GetString44(), StringTable.GetString0()))

    End Function


    ''' <summary>
    ''' Returns the second-to-last CR-separated piece, passed through Escape; the caller replaces a
    ''' non-numeric result with 0.
    ''' </summary>
    Private Function ParselPasswordLastChange(stringa As String, user As String)

        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)
        Return Escape(righe(righe.Length - 2))

    End Function

    ''' <summary>
    ''' Copies the array into a list, removes Nothing and empty entries and returns a new array.
    ''' Whitespace-only entries are kept.
    ''' </summary>
    Public Function PulisciArray(arr As String()) As String()
        Dim newArr As New List(Of String)(arr)
        newArr.RemoveAll(Function(str) String.IsNullOrEmpty(str))
        Return newArr.ToArray()
    End Function
    ''' <summary>
    ''' Creates a user for every line containing GetString85. The line is split on spaces with empty
    ''' pieces dropped. Piece 0, with GetString86 and GetString87 removed, is the name, and piece 2
    ''' fills PasswordExpires; the other fields are fixed values. A matching line with fewer than
    ''' three pieces throws to the caller.
    ''' </summary>
    Private Function ParselshwUser(stringa As String, user As String) As List(Of IATUser)

        Dim Name As String
        Dim disabled As String
        Dim Status As String
        Dim Fullname As String
        Dim PasswordExpires As String
        Dim PasswordChange As String
        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)

        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)
        Dim UserList As New List(Of IATUser)

        For Each riga As String In righe
            If riga.Contains(StringTable.GetString85()) Then

                Dim elementi As String() = PulisciArray(riga.Split(" "c))


                Name = elementi(0).Replace(StringTable.GetString86(), StringTable.GetString0()).Replace(StringTable.GetString87(), StringTable.GetString0())
                disabled = StringTable.GetString20()
                Fullname = StringTable.GetString20()
                PasswordExpires = elementi(2)
                Status = StringTable.GetString79()
                PasswordChange = StringTable.GetString0()
                Dim uat As New IATUser(0, Name, disabled, Fullname, PasswordExpires, PasswordChange, Status)
                UserList.Add(uat)

            End If
        Next

        Return UserList
    End Function

    ''' <summary>
    ''' Same pattern and replacement that CleanString applies; ParseDisK, ParselsSystemD and
    ''' Parsedpkg use it to make single-space splitting line up.
    ''' </summary>
    Public Function ReplaceMultipleSpacesWithSingle(ByVal input As String) As String
        Return Regex.Replace(input, StringTable.GetString80(), StringTable.GetString44())
    End Function
    ''' <summary>
    ''' Parses a service table. Nothing is read until a line containing GetString70 or GetString92
    ''' has been seen, and because that test runs after parsing, the header line itself is never
    ''' parsed. Each later row is collapsed and split on spaces: column 0 is the name, 1 the PID
    ''' status and 2 the load status. Columns after index 4 are joined into Stato, falling back to
    ''' column 4. Rows that throw are skipped.
    ''' </summary>
    Private Function ParselsSystemD(stringa As String, ComputerID As String) As List(Of Service)

        Dim services As New List(Of Service)
        Dim Nome_Servizio As String = StringTable.GetString0()
        Dim StatoLoad As String = StringTable.GetString0()
        Dim Stato As String = StringTable.GetString0()
        Dim Descrizione As String = StringTable.GetString0()
        Dim StatoPID As String = StringTable.GetString0()

        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)
        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)
        Dim calcolo As Boolean = False
        Dim outdex As Integer = 0
        For Each riga As String In righe
            outdex = 0
            If calcolo = True Then
                Try
                    riga = ReplaceMultipleSpacesWithSingle(riga)
                    riga = riga.Replace(StringTable.GetString88(), StringTable.GetString0())

                    ' Verify that row is not empthy
                    If riga.Length() = Nothing Then
                        Continue For
                    End If

                    ' An empty first piece means the row began with a separator; for example ' a b
                    ' c' splits into '', 'a', 'b', 'c'. outdex = 1 then shifts the name, PID and
                    ' load columns by one. The join of the trailing columns does not apply this
                    ' shift.
                    If riga.Split(" "c)(0).Length() = Nothing Then
                        outdex = 1
                    End If

                    StatoPID = Trim(riga.Split(" "c)(1 + outdex))
                    StatoLoad = Trim(riga.Split(" "c)(2 + outdex))
                    Nome_Servizio = Trim(riga.Split(" "c)(0 + outdex))

                    Stato = StringTable.GetString0()
                    Dim contatore As Integer = 0
                    For Each r As String In riga.Split(" "c)

                        If contatore > 4 Then
                            Stato += StringTable.GetString44() + r
                        End If
                        contatore = contatore + 1
                    Next

                    If Stato = StringTable.GetString0() Then
                        Stato = riga.Split(" "c)(4 + outdex)
                    End If

                    If StatoLoad = StringTable.GetString89() Or StatoLoad = StringTable.GetString90() Then
                        If StatoLoad.Contains(StringTable.GetString91()) Then
                            ' StatoLoad is a String, so it receives the text form of True or
                            ' False. Only rows whose load value equals GetString89 or GetString90
                            ' reach this point.
                            StatoLoad = True
                        Else
                            StatoLoad = False
                        End If

                        Dim sd = New Service(ComputerID, Escape(Nome_Servizio), Escape(Descrizione), StatoLoad, Escape(Stato), StatoPID, thetime)
                        services.Add(sd)
                    Else
                        Continue For
                    End If

                Catch ex As Exception

                End Try

            End If

            If riga.Contains(StringTable.GetString70()) Or riga.Contains(StringTable.GetString92()) = True Then

                calcolo = True
            End If

        Next
        Return services
    End Function


    ''' <summary>
    ''' Removes GetString86 from the whole text. For each line that starts with a digit after
    ''' trimming and Escape, piece 0 becomes the numeric state and piece 1 the name. Fields must be
    ''' separated by a single space, because extra spaces produce empty pieces.
    ''' </summary>
    Private Function ParselsProcess(stringa As String, ComputerID As String) As List(Of IATProcess)

        Dim processes As New List(Of IATProcess)
        Dim Nome_Servizio As String
        Dim Stato As Integer
        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)
        stringa = stringa.Replace(StringTable.GetString86(), StringTable.GetString0())
        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)

        For Each riga As String In righe
            Try

                riga = Escape(Trim(riga))
                ' A non-numeric first piece fails the implicit conversion to Integer, and the
                ' Catch skips the line.
                If StartsWithNumber(riga) = True Then
                    Nome_Servizio = riga.Split(" "c)(1)
                    Stato = riga.Split(" "c)(0)


                    Dim sd = New IATProcess(ComputerID, Nome_Servizio, Stato, thetime)
                    processes.Add(sd)

                End If


            Catch ex As Exception

            End Try

        Next

        Return processes

    End Function


    ''' <summary>
    ''' Returns False for Nothing or empty text; otherwise it tests only the first character with
    ''' Char.IsDigit, which also accepts non-ASCII Unicode decimal digits.
    ''' </summary>
    Public Function StartsWithNumber(input As String) As Boolean
        If String.IsNullOrEmpty(input) Then
            Return False
        End If

        Return Char.IsDigit(input(0))
    End Function


    ''' <summary>
    ''' Returns the trimmed text between the first GetString93 and the first GetString94. The +1
    ''' skips one character past the start marker, so markers found at indexes 4 and 9 give
    ''' characters 5 to 8. A missing start marker makes startIndex 0, and an end marker not after
    ''' the start also yields an empty string.
    ''' </summary>
    Public Function ExtractGBValue(input As String) As String
        ' Definisci l'indice iniziale e finale della sottostringa desiderata.
        Dim startIndex As Integer = input.IndexOf(StringTable.GetString93()) + 1
        Dim endIndex As Integer = input.IndexOf(StringTable.GetString94())

        ' Verifica se gli indici sono validi e restituisci la sottostringa desiderata.
        If startIndex > 0 AndAlso endIndex > startIndex Then
            Return input.Substring(startIndex, endIndex - startIndex).Trim()
        Else
            Return String.Empty ' Restituisci una stringa vuota se gli indici non sono validi.
        End If
    End Function

    ''' <summary>
    ''' Reads nothing until a line containing GetString95. A name line sets friendlyName and a
    ''' provisional model, which a later GetString101 or GetString102 line can replace with
    ''' GetString100. A record is added once name, model and a non-zero size are present, and only
    ''' friendlyName is reset afterwards. Model, serial, firmware and size therefore carry over to
    ''' the next disk unless their own lines replace them.
    ''' </summary>
    Private Function ParsePhysicalDisk(stringa As String, id_computer As String) As List(Of PhysicalDisk)

        Dim friendlyName As String = StringTable.GetString0()
        Dim model As String = StringTable.GetString0()
        Dim serialnumber As String = StringTable.GetString20()
        Dim firmwareversion As String = StringTable.GetString20()
        Dim size As Double = 0
        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)
        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)
        Dim current As Integer = 0

        Dim Lista As New List(Of PhysicalDisk)
        Dim begin_data As Boolean = False
        For Each riga As String In righe

            If riga.Contains(StringTable.GetString95()) Then
                begin_data = True
            End If
            If begin_data = True Then


                If riga.Contains(StringTable.GetString24()) Or riga.Contains(StringTable.GetString96()) Then
                    friendlyName = Trim(riga.Split(":"c)(1))
                    If riga.ToLower.Contains(StringTable.GetString97()) Then
                        model = StringTable.GetString98()
                    ElseIf riga.ToLower.Contains(StringTable.GetString99()) Then
                        model = StringTable.GetString100()

                    Else
                        model = StringTable.GetString55()

                    End If

                End If

                If riga.Contains(StringTable.GetString101()) Or riga.Contains(StringTable.GetString102()) Then
                    model = StringTable.GetString100()

                End If


                If riga.Contains(StringTable.GetString25()) Then
                    serialnumber = Trim(riga.Split(":"c)(1))


                End If


                If riga.Contains(StringTable.GetString103()) Then
                    firmwareversion = Trim(riga.Split(":"c)(1))


                End If

                If riga.Contains(StringTable.GetString39()) Or riga.Contains(StringTable.GetString40()) Then

                    ' ExtractGBValue returns text that is converted implicitly to Double; an empty
                    ' or non-numeric result throws InvalidCastException out of this function.
                    size = ExtractGBValue(Trim(riga.Split(":"c)(1)))
                End If

                If friendlyName <> StringTable.GetString0() And model <> StringTable.GetString0() And size <> 0 Then
                    Dim disk As New PhysicalDisk(id_computer, StringTable.GetString0(), Escape(friendlyName), Escape(model), Escape(serialnumber), Escape(firmwareversion), size, thetime)
                    Lista.Add(disk)
                    friendlyName = StringTable.GetString0()
                End If

            End If
            current = current + 1
        Next

        Return Lista
    End Function
    ''' <summary>
    ''' Before parsing, repeats Main's key check through dbpw and re-creates ActiveDatabase from
    ''' that config. It then takes socket, status, L2 cache and architecture from labelled lines. A
    ''' GetString106 line supplies the text after '@', and a GetString107 line replaces it when it
    ''' comes later.
    ''' </summary>
    Private Function Parselscpu(stringa As String, user As String) As Processor

        Dim OSArch As String = StringTable.GetString0()
        Dim Proc_Status As String = StringTable.GetString0()
        Dim Proc_L2_Cache As String = StringTable.GetString0()
        Dim Proc_socket As String = StringTable.GetString0()
        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)

        Try
            ' Replaces the shared config, Key, SUBSRIPTION_ACTIVE and ActiveDatabase while a host
            ' is being inventoried, so every database call that follows in ScanTimer_Tick goes to
            ' the new instance.
            dbpw.UpdateDB(dbpw.GetDbVersion())

            config = dbpw.GetConfig()

            Key = Encryptor.AES_Decrypt(config.KEY, pippa)
            SUBSRIPTION_ACTIVE = VerificaKey(Key, True)

            If SUBSRIPTION_ACTIVE Then
                If config.SQLUser.Length > 0 And config.SQLPassword.Length > 0 Then
                    Is_MSSQL = True
                End If
            End If
        Catch ex As Exception

        End Try

        ActiveDatabase = Database.GetInstance(Is_MSSQL, config)

        Dim righe() As String = stringa.Split(ControlChars.Cr)
        Dim current As Integer = 0

        For Each riga As String In righe

            If riga.Contains(StringTable.GetString104()) Then
                Proc_socket = Trim(riga.Split(":"c)(1))
            End If

            If riga.Contains(StringTable.GetString105()) Then
                Proc_Status = Trim(riga.Split(":"c)(1))
            End If

            ' The split at '@' throws when the value has no '@'; the Catch leaves the previous
            ' cache value in place.
            If riga.Contains(StringTable.GetString106()) Then
                Try
                    Proc_L2_Cache = Trim(riga.Split(":"c)(1)).Split("@"c)(1)
                Catch ex As Exception

                End Try

            End If

            If riga.Contains(StringTable.GetString107()) Then
                Proc_L2_Cache = Trim(riga.Split(":"c)(1))
            End If
            If riga.Contains(StringTable.GetString83()) Then
                OSArch = Trim(riga.Split(":"c)(1))
            End If

            current = current + 1
        Next

        Return New Processor(0, Proc_socket, StringTable.GetString0(), OSArch, StringTable.GetString0(), Proc_Status, Proc_Status, Proc_L2_Cache, thetime)
    End Function

    ''' <summary>
    ''' Repeats the same key check and ActiveDatabase refresh as Parselscpu. It then turns each line
    ''' containing GetString108 into a Software entry: after spaces are collapsed and the
    ''' GetString109 pattern is applied, piece 0 is the name and piece 1 the version. Every later
    ''' piece is appended, each preceded by GetString44, as the architecture.
    ''' </summary>
    Private Function Parsedpkg(stringa As String, user As String) As List(Of Software)
        Dim Name As String = StringTable.GetString0()
        Dim Version As String = StringTable.GetString0()
        Dim Architecture As String = StringTable.GetString0()
        Dim SoftwareList As New List(Of Software)
        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)

        Try
            dbpw.UpdateDB(dbpw.GetDbVersion())

            config = dbpw.GetConfig()

            Key = Encryptor.AES_Decrypt(config.KEY, pippa)
            SUBSRIPTION_ACTIVE = VerificaKey(Key, True)

            If SUBSRIPTION_ACTIVE Then
                If config.SQLUser.Length > 0 And config.SQLPassword.Length > 0 Then
                    Is_MSSQL = True
                End If
            End If
        Catch ex As Exception

        End Try

        ActiveDatabase = Database.GetInstance(Is_MSSQL, config)

        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)

        For Each riga As String In righe

            riga = riga.Replace(StringTable.GetString86(), String.Empty)

            ' Only lines with this token are parsed; a line that throws prints an empty console
            ' line and is skipped.
            If riga.Contains(StringTable.GetString108()) Then
                ' Rimuovere gli spazi ridondanti prima di eseguire lo split
                riga = ReplaceMultipleSpacesWithSingle(riga)

                Try
                    ' Dividere la stringa in parti distinte
                    Dim parti As String() = Regex.Replace(riga, StringTable.GetString109(), StringTable.GetString44()).Split(" "c)

                    ' Ora che abbiamo le parti separate, possiamo assegnarle ai rispettivi campi
                    Name = Escape(parti(0))
                    ' Names longer than 30 characters, measured after Escape, are skipped
                    ' entirely.
                    If Name.Length > 30 Then
                        Continue For
                    End If

                    Version = Escape(parti(1))
                    Dim contatore As Integer = 0
                    Architecture = StringTable.GetString0()

                    For Each parolina As String In parti
                        If contatore >= 2 Then
                            Architecture += StringTable.GetString44() & Escape(parolina)
                        End If
                        contatore = contatore + 1
                    Next


                    Dim Sftw As New Software(Escape(Name), Escape(Version), Escape(Architecture), thetime, True)
                    SoftwareList.Add(Sftw)
                Catch ex As Exception
                    Console.WriteLine(StringTable.GetString0())
                End Try
            End If

        Next


        Return SoftwareList
    End Function

    ''' <summary>
    ''' Uses the same splitting as Parsedpkg but on single spaces, without the token filter, the
    ''' length cap or the regex. Every line without GetString110 is tried, and lines with fewer than
    ''' two pieces throw and are skipped with an empty console line.
    ''' </summary>
    Private Function Parserpm(stringa As String, user As String) As List(Of Software)
        Dim Name As String = StringTable.GetString0()
        Dim Version As String = StringTable.GetString0()
        Dim Architecture As String = StringTable.GetString0()
        Dim SoftwareList As New List(Of Software)
        Dim thetime As Integer = ManagementDate.DateTimeToEpoch(Now)

        Dim righe() As String
        righe = stringa.Split(ControlChars.Cr)


        For Each riga As String In righe

            riga = riga.Replace(StringTable.GetString86(), String.Empty)
            If riga.Contains(StringTable.GetString110()) Then
                Continue For
            End If

            Try
                ' Dividere la stringa in parti distinte
                Dim parti As String() = riga.Split(" "c)

                ' Ora che abbiamo le parti separate, possiamo assegnarle ai rispettivi campi
                Name = Escape(parti(0))

                Version = Escape(parti(1))
                Dim contatore As Integer = 0
                Architecture = StringTable.GetString0()

                For Each parolina As String In parti
                    If contatore >= 2 Then
                        Architecture += StringTable.GetString44() & Escape(parolina)
                    End If
                    contatore = contatore + 1
                Next


                Dim Sftw As New Software(Escape(Name), Escape(Version), Escape(Architecture), thetime, True)
                SoftwareList.Add(Sftw)

            Catch ex As Exception
                Console.WriteLine(StringTable.GetString0())
            End Try

        Next

        Return SoftwareList
    End Function


    ' Function to install any command based if is present or not

    Private Function InstallCommand(comando As String, distroLinux As String, sshClient As SshClient, password As String, Optional pakage As String = "", Optional sudo As String = "")
        ' Makes sure a tool exists on the remote host. It runs GetString111 followed by comando
        ' and treats a non-empty, single-line reply that does not contain GetString112 as meaning
        ' the tool is present. Otherwise it installs pakage, or comando when pakage is empty, with
        ' the steps for the detected distribution, typing the password whenever a reply contains
        ' GetString124. Output goes only to the console, and nothing is returned.
        Dim singlecommand As Boolean = False

        Dim checkcommand As String = StringTable.GetString111() & comando


        Using command As SshCommand = sshClient.CreateCommand(checkcommand)
            Dim result As String = command.Execute()


            If result.Split(ControlChars.Cr).Count = 1 And result.ToLower.Contains(StringTable.GetString112()) = False And result.Length > 0 Then
                singlecommand = True
            End If


        End Using


        ' pakage replaces comando only after the check, so the presence test uses the command name
        ' while the install uses the package name.
        If pakage.Length > 0 Then
            comando = pakage
        End If

        If singlecommand = False Then
            Select Case distroLinux

                ' For this distribution every command gets the sudo prefix. If the reply contains
                ' GetString125 or GetString126, it sends GetString127 and answers a GetString19
                ' prompt with the password. When the reply then contains GetString70, it clears
                ' sudo and repeats the command without the prefix. The same sequence follows the
                ' install command.
                Case StringTable.GetString113()
                    checkcommand = sudo & StringTable.GetString121()
                    ' The arguments are the terminal name, 80 columns, 24 rows, an 800 × 600 pixel
                    ' size and a 1024-byte buffer.
                    Using shellStream As ShellStream = sshClient.CreateShellStream(StringTable.GetString122(), 80, 24, 800, 600, 1024)


                        shellStream.WriteLine(sudo & StringTable.GetString123())

                        ' Leggo la risposta del server
                        Dim response As String = ReadStream(shellStream)
                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If
                        If response.Contains(StringTable.GetString125()) Or response.Contains(StringTable.GetString126()) Then
                            shellStream.WriteLine(StringTable.GetString127())
                            response = ReadStream(shellStream)

                            If response.Contains(StringTable.GetString19()) Then
                                shellStream.WriteLine(password)
                                response = ReadStream(shellStream)
                                If response.Contains(StringTable.GetString70()) Then
                                    sudo = StringTable.GetString0()
                                    shellStream.WriteLine(sudo & StringTable.GetString123())
                                    response = response & ReadStream(shellStream)


                                End If
                            End If


                        End If

                        Console.WriteLine(StringTable.GetString128() & response)
                        shellStream.WriteLine(sudo & StringTable.GetString129() & comando)
                        response = ReadStream(shellStream)
                        Console.WriteLine(StringTable.GetString130() & response)

                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If
                        If response.Contains(StringTable.GetString125()) Or response.Contains(StringTable.GetString126()) Then
                            shellStream.WriteLine(StringTable.GetString127())
                            response = ReadStream(shellStream)

                            If response.Contains(StringTable.GetString19()) Then
                                shellStream.WriteLine(password)
                                response = ReadStream(shellStream)
                                If response.Contains(StringTable.GetString70()) Then
                                    sudo = StringTable.GetString0()
                                    shellStream.WriteLine(sudo & StringTable.GetString129() & comando)
                                    response = response & ReadStream(shellStream)


                                End If
                            End If


                        End If

                        Console.WriteLine(StringTable.GetString128() & response)


                    End Using
                ' This branch runs one non-interactive command, so a password prompt cannot be
                ' answered here.
                Case StringTable.GetString114()
                    checkcommand = StringTable.GetString131() & comando
                    Using installCmd As SshCommand = sshClient.CreateCommand(checkcommand)
                        Dim installOutput As String = installCmd.Execute()
                        Console.WriteLine(installOutput)


                    End Using
                ' Sends two fixed commands, GetString133 and then GetString134, answering a
                ' password prompt after each; comando is not used in this branch.
                Case StringTable.GetString115()

                    Using shellStream As ShellStream = sshClient.CreateShellStream(StringTable.GetString132(), 80, 24, 800, 600, 1024)


                        shellStream.WriteLine(StringTable.GetString133())

                        ' Leggo la risposta del server
                        Dim response As String = ReadStream(shellStream)
                        Console.WriteLine(StringTable.GetString130() & response)

                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If

                        Console.WriteLine(StringTable.GetString128() & response)
                        shellStream.WriteLine(StringTable.GetString134())
                        response = ReadStream(shellStream)
                        Console.WriteLine(StringTable.GetString130() & response)

                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If

                        Console.WriteLine(StringTable.GetString128() & response)

                    End Using
                ' Sends GetString135 and then GetString136, each followed by comando, answering a
                ' password prompt after each.
                Case StringTable.GetString116()

                    Using shellStream As ShellStream = sshClient.CreateShellStream(StringTable.GetString132(), 80, 24, 800, 600, 1024)


                        shellStream.WriteLine(StringTable.GetString135() & comando)

                        ' Leggo la risposta del server
                        Dim response As String = ReadStream(shellStream)
                        Console.WriteLine(StringTable.GetString130() & response)

                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If

                        Console.WriteLine(StringTable.GetString128() & response)

                        shellStream.WriteLine(StringTable.GetString136() & comando)
                        response = ReadStream(shellStream)
                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If

                        Console.WriteLine(response)
                    End Using
                ' Writes two commands without checking for password prompts; the second uses
                ' pakage as given, which is empty when the caller passed none.
                Case StringTable.GetString117()

                    Using shellStream As ShellStream = sshClient.CreateShellStream(StringTable.GetString132(), 80, 24, 800, 600, 1024)


                        shellStream.WriteLine(StringTable.GetString137() & comando)

                        ' Leggo la risposta del server
                        Console.WriteLine(ReadStream(shellStream))

                        shellStream.WriteLine(StringTable.GetString138() & pakage)

                        Console.WriteLine(ReadStream(shellStream))


                    End Using


                Case StringTable.GetString118()

                    Using shellStream As ShellStream = sshClient.CreateShellStream(StringTable.GetString132(), 80, 24, 800, 600, 1024)

                        shellStream.WriteLine(StringTable.GetString139() & comando)

                        ' Leggo la risposta del server
                        Dim response As String = ReadStream(shellStream)

                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If
                        Console.WriteLine(response)

                        shellStream.WriteLine(StringTable.GetString140() & comando)

                        response = ReadStream(shellStream)

                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If
                        Console.WriteLine(response)


                    End Using
                ' Follows the common two-step pattern: a fixed preparatory command, then the
                ' install command with comando, answering a password prompt after each.
                Case StringTable.GetString119()

                    Using shellStream As ShellStream = sshClient.CreateShellStream(StringTable.GetString132(), 80, 24, 800, 600, 1024)


                        shellStream.WriteLine(StringTable.GetString141())

                        ' Leggo la risposta del server
                        Dim response As String = ReadStream(shellStream)
                        Console.WriteLine(StringTable.GetString130() & response)

                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If

                        Console.WriteLine(StringTable.GetString128() & response)

                        shellStream.WriteLine(StringTable.GetString142() & comando)


                        ' Leggo la risposta del server
                        response = ReadStream(shellStream)
                        Console.WriteLine(StringTable.GetString130() & response)

                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If

                        Console.WriteLine(StringTable.GetString128() & response)
                    End Using
                Case StringTable.GetString120()

                    Using shellStream As ShellStream = sshClient.CreateShellStream(StringTable.GetString132(), 80, 24, 800, 600, 1024)


                        shellStream.WriteLine(StringTable.GetString143())

                        ' Leggo la risposta del server
                        Dim response As String = ReadStream(shellStream)
                        Console.WriteLine(StringTable.GetString130() & response)

                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If

                        Console.WriteLine(StringTable.GetString128() & response)

                        shellStream.WriteLine(StringTable.GetString144() & comando)


                        ' Leggo la risposta del server
                        response = ReadStream(shellStream)
                        Console.WriteLine(StringTable.GetString130() & response)

                        If response.Contains(StringTable.GetString124()) Then

                            shellStream.WriteLine(password)
                            response = ReadStream(shellStream)

                        End If

                        Console.WriteLine(StringTable.GetString128() & response)

                    End Using
            End Select

        End If

    End Function
    ''' <summary>
    ''' Parses with either of two exact formats in the invariant culture. With DateTimeStyles.None
    ''' the result has Unspecified kind, so ToUniversalTime treats it as local time before the epoch
    ''' is subtracted. A local time one day after the epoch on a UTC+1 machine gives 86400 − 3600 =
    ''' 82800. It returns −1 when neither format matches.
    ''' </summary>
    Function ConvertToUnixTimestampLastPassword(dateString As String) As Long
        ' Definisci il modello di data e ora
        Dim formats() As String = {StringTable.GetString145(), StringTable.GetString146()}

        ' Tenta di convertire la stringa in una data e ora
        Dim dateUTC As DateTime

        If DateTime.TryParseExact(dateString, formats, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dateUTC) Then
            ' Definisci l'epoca di partenza per il timestamp Unix (1 gennaio 1970)
            Dim epoch As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

            ' Calcola il timestamp in secondi
            Dim timestamp As Long = CLng((dateUTC.ToUniversalTime - epoch).TotalSeconds)

            Return timestamp
        Else
            ' Se la conversione fallisce, restituisci un valore non valido
            Return -1
        End If
    End Function

    ''' <summary>
    ''' True whenever IPAddress.TryParse accepts the text, which includes IPv6 and shorthand forms
    ''' such as a bare number; a host name gives False.
    ''' </summary>
    Function IsValidIp(ip As String) As Boolean
        Dim parsedAddress As Net.IPAddress
        Return Net.IPAddress.TryParse(ip, parsedAddress)
    End Function
    ''' <summary>
    ''' Runs one full scan pass. It re-verifies the key, waiting for a key press and exiting when
    ''' inactive. It loads SNMP communities, SSH credentials and v3 user names, and then, unless a
    ''' pass is already running, visits every address of every stored range. Each address is pinged
    ''' once; each credential whose host entries match gets an SSH inventory, and then SNMP is
    ''' tried.
    ''' </summary>
    Private Sub ScanTimer_Tick(sender As Object, e As ElapsedEventArgs, config As IATConfig)

        ' Called without no_internet_chk, so an unreachable endpoint makes VerificaKey reload the
        ' config, re-create ActiveDatabase and return False.
        SUBSRIPTION_ACTIVE = VerificaKey(Key)

        If SUBSRIPTION_ACTIVE = False Then
            ConsoleLog(StringTable.GetString16())
            Console.ReadKey()
            Exit Sub
        End If
        Dim communities = ActiveDatabase.GetLoginAuthSNMP()
        ' A flat list read in groups of five: index i is the credential id and i + 1 the encrypted
        ' user name. The type filter is GetString147 encrypted with pippa, so it only matches rows
        ' stored with the same passphrase.
        Dim Credential_String = ActiveDatabase.GetCredentiaByTpy(Encryptor.AES_Encrypt(StringTable.GetString147(), pippa))
        Dim v3UserRows = ActiveDatabase.GetTabVar(StringTable.GetString148(), Nothing, Nothing, Nothing)


        Dim v3Users As New List(Of String)
        For Each row As TabVar In v3UserRows
            ' The last character of each field is dropped to form the user name; an empty field
            ' makes Substring throw ArgumentOutOfRangeException.
            v3Users.Add(row.Field.Substring(0, row.Field.Length - 1))

        Next
        ' Checked only after the three lists are loaded, so a call that finds a pass already
        ' running still makes those database reads.
        If Not poller_occupato Then

            poller_occupato = True
            Try

            Dim Arr As List(Of TabVar) = ActiveDatabase.GetTabVar(StringTable.GetString149(), StringTable.GetString150(), Nothing, Nothing)
            If Arr.Count = 0 Then
                Console.WriteLine(StringTable.GetString151())
            End If
            For Each Range As TabVar In Arr
                Console.WriteLine(Now & StringTable.GetString152() & Range.Value)

                Dim RangeIP1 As Long = ToInt(Range.Value.ToString.Split("-"c)(0))
                Dim RangeIP2 As Long = ToInt(Range.Value.ToString.Split("-"c)(1))
                Dim pos As Integer = 0

                ' The subnet flag is read once per range and used only when software is saved.
                Dim subnet_scan = ActiveDatabase.GetTabVar(StringTable.GetString153(), StringTable.GetString154(), Nothing, Nothing)
                Dim subnet As Boolean
                ' Count is used as a Boolean: any non-zero count reads the first row's value.
                If subnet_scan.Count Then
                    subnet = subnet_scan(0).Value
                End If


                ' Loop through the range of IP addresses
                For actualIP As Long = RangeIP1 To RangeIP2

                    ' And binds tighter than Or, so this reads (ends equal And pos = 0) Or ends
                    ' differ. A single-address range is scanned once, and wider ranges scan every
                    ' address.
                    If RangeIP2 = RangeIP1 And pos = 0 Or Not RangeIP2 = RangeIP1 Then
                        ' Convert the long IP address to the string representation
                        Dim ip_address As String = ToAddr(actualIP)
                        Dim success_v1_v2 As Boolean = False

                        Console.WriteLine(Now & StringTable.GetString155() & ip_address)

                        ' Pings with a 200 ms timeout. A False result skips SSH and SNMP for this
                        ' address and instead removes its reverse-DNS name from the connected
                        ' list, once per credential.
                        Dim couldping As Boolean = My.Computer.Network.Ping(ip_address, 200)

                        For i As Integer = 0 To Credential_String.Count - 1 Step 5
                            ' The stored host entries for this credential id; each may be an
                            ' address or a name.
                            Dim hostVars As List(Of TabVar) = ActiveDatabase.GetTabVar(StringTable.GetString156(), Credential_String(i), Nothing, Nothing)

                            If couldping Then
                                Dim exist As Boolean = False
                                Dim hostAddress As String

                                For Each tv As TabVar In hostVars

                                    If tv.Value = ip_address Then
                                        exist = True
                                        hostAddress = ip_address
                                    End If
                                    ' Name entries count as a match when GetComputerIP, queried
                                    ' with the address wrapped in GetString157 and GetString158,
                                    ' returns that same name.
                                    If exist = False And IsValidIp(tv.Value) = False Then

                                        'Controllo se ce la risposta da GetComputerIP
                                        Dim reverseip As String = ActiveDatabase.GetComputerIP(StringTable.GetString157() & ip_address & StringTable.GetString158())

                                        If Not reverseip Is Nothing Then
                                            If tv.Value = reverseip Then

                                                exist = True
                                                hostAddress = ip_address


                                            End If
                                        End If


                                    End If
                                Next


                                'SSH-Shall start from here

                                If exist Then


                                    ActiveDatabase.GetTabVar(StringTable.GetString159(), Credential_String(i), Nothing, Nothing)
                                    ' The password comes from a separate lookup by credential id
                                    ' and is decrypted with pippa. p is set so HandleKeyEvent can
                                    ' answer keyboard-interactive prompts with it.
                                    Dim username As String = Encryptor.AES_Decrypt(Credential_String(i + 1), pippa)
                                    Dim password As String = Encryptor.AES_Decrypt(ActiveDatabase.GetCredentiaByID(Credential_String(i))(1), pippa)
                                    p = password
                                    Dim commandcheck As String = StringTable.GetString160()


                                    ' Creazione della tastiera interattiva per gestire la richiesta di password
                                    Dim keyboardInteractiveAuthMethod As New KeyboardInteractiveAuthenticationMethod(username)
                                    AddHandler keyboardInteractiveAuthMethod.AuthenticationPrompt, AddressOf HandleKeyEvent

                                    ' Creazione dell'autenticazione della password
                                    Dim passwordAuthMethod As New PasswordAuthenticationMethod(username, password)
                                    ' Both keyboard-interactive and plain password methods are
                                    ' offered for the same user and host.
                                    Dim sshConnection As New ConnectionInfo(hostAddress, username, keyboardInteractiveAuthMethod, passwordAuthMethod)
                                    Dim oSDistro As String = StringTable.GetString0()
                                    ' The current Unix time serves as the snapshot stamp passed to
                                    ' every Add call for this host.
                                    Dim id_computer As Integer = ManagementDate.DateTimeToEpoch(Now)


                                    Using client As New SshClient(sshConnection)
                                        Try


                                            client.Connect()

                                            Console.WriteLine(Now & StringTable.GetString161())
                                            ' The output of GetString160 is matched
                                            ' case-insensitively against each known distribution
                                            ' name, and the first match in list order wins.
                                            Using command As SshCommand = client.CreateCommand(commandcheck)
                                                Dim result As String = command.Execute()

                                                Dim distrolinuxlist As New List(Of String) From {
                                            StringTable.GetString113(),
                                            StringTable.GetString114(),
                                            StringTable.GetString115(),
                                            StringTable.GetString116(),
                                            StringTable.GetString117(),
                                            StringTable.GetString118(),
                                            StringTable.GetString119(),
                                            StringTable.GetString120()
                                            }
                                                For Each distro As String In distrolinuxlist
                                                    If result.ToLower.Contains(distro.ToLower) Then
                                                        oSDistro = distro
                                                        Exit For
                                                    End If
                                                Next

                                            End Using


                                            Console.WriteLine(Now & StringTable.GetString162() & oSDistro)

                                            Dim sudo As String = StringTable.GetString0()


                                            ' Only this distribution gets the GetString163 prefix.
                                            ' InstallCommand receives sudo by value, so when it
                                            ' clears the prefix this caller keeps it; only the
                                            ' user loop below can clear it for the rest of the
                                            ' host.
                                            If oSDistro = StringTable.GetString113() Then
                                                sudo = StringTable.GetString163()
                                            End If

                                            Dim userList As New List(Of IATUser)
                                            Dim cont As Integer = 0
                                            Dim CompId As Integer
                                            ' A single 120 × 100 shell carries the inventory
                                            ' commands that follow, so each ReadStream can also
                                            ' pick up leftover output from the previous command.
                                            Using shellStream1 As ShellStream = client.CreateShellStream(StringTable.GetString132(), 120, 100, 800, 600, 1024)

                                                shellStream1.WriteLine(StringTable.GetString164())
                                                ' Ricevo tutti user del sistema

                                                shellStream1.WriteLine(StringTable.GetString165())
                                                Dim response As String = ReadStream(shellStream1)


                                                If response.Contains(StringTable.GetString124()) Then

                                                    shellStream1.WriteLine(password)
                                                    response = ReadStream(shellStream1)

                                                End If
                                                ' The user list is parsed from the reply to
                                                ' GetString165, after the password has been typed if
                                                ' it was asked for.
                                                userList = ParselshwUser(response, username)

                                                response = ReadStream(shellStream1)

                                                Dim user2 As IATUser

                                                For Each User As IATUser In userList

                                                    ' With more than one user, the first is skipped.
                                                    ' user2 is rebuilt for each remaining user, so only
                                                    ' the last user processed is saved after the loop.
                                                    If userList.Count > 1 And cont = 0 Then
                                                        cont = 1
                                                        Continue For
                                                    End If

                                                    shellStream1.WriteLine(sudo & StringTable.GetString166() & ShellQuote(User.Username) & StringTable.GetString167())
                                                    ' response grows across users, so
                                                    ' ParselPasswordLastChange reads the second-to-last
                                                    ' line of everything gathered so far, unless a
                                                    ' password prompt reset it.
                                                    response += ReadStream(shellStream1)



                                                    If response.Contains(StringTable.GetString124()) Then

                                                        shellStream1.WriteLine(password)
                                                        response = ReadStream(shellStream1)

                                                    End If

                                                    If response.Contains(StringTable.GetString125()) Then
                                                        shellStream1.WriteLine(StringTable.GetString127())
                                                        response = ReadStream(shellStream1)

                                                        If response.Contains(StringTable.GetString19()) Then
                                                            shellStream1.WriteLine(password)
                                                            response = ReadStream(shellStream1)
                                                            If response.Contains(StringTable.GetString70()) Then
                                                                sudo = StringTable.GetString0()
                                                                shellStream1.WriteLine(sudo & StringTable.GetString166() & ShellQuote(User.Username) & StringTable.GetString167())
                                                                response = response & ReadStream(shellStream1)


                                                            End If
                                                        End If


                                                    End If

                                                    Dim lastPasswordChange = ParselPasswordLastChange(response, username)

                                                    ' A non-numeric last-change value is stored as 0.
                                                    If Not IsNumeric(lastPasswordChange) Then
                                                        lastPasswordChange = 0
                                                    End If

                                                    user2 = New IATUser(0, User.Username, User.Domain, User.DomainRole, User.IP, lastPasswordChange, User.Enabled)
                                                Next
                                                Console.WriteLine(response)
                                                ' fine ricerca user

                                                InstallCommand(StringTable.GetString168(), oSDistro, client, password, StringTable.GetString168(), sudo)

                                                ' The reply text for the Computer, BIOS and OS
                                                ' parsers is assembled from three commands,
                                                ' GetString168, GetString169 and GetString171. The
                                                ' first resets response and the other two append to
                                                ' it, so each parser sees all three outputs.
                                                shellStream1.WriteLine(sudo & StringTable.GetString168())
                                                response = ReadStream(shellStream1)

                                                If response.Contains(StringTable.GetString124()) Then

                                                    shellStream1.WriteLine(password)
                                                    response = ReadStream(shellStream1)

                                                End If

                                                shellStream1.WriteLine(StringTable.GetString169())
                                                response += ReadStream(shellStream1)
                                                If response.Contains(StringTable.GetString124()) Then
                                                    shellStream1.WriteLine(password)
                                                    response += ReadStream(shellStream1)
                                                End If
                                                InstallCommand(StringTable.GetString170(), oSDistro, client, password, StringTable.GetString170(), sudo)
                                                shellStream1.WriteLine(sudo & StringTable.GetString171())
                                                response = response + ReadStream(shellStream1)
                                                If response.Contains(StringTable.GetString124()) Then
                                                    shellStream1.WriteLine(password)
                                                    response = response + ReadStream(shellStream1)
                                                End If


                                                Console.WriteLine(response)

                                                shellStream1.WriteLine(StringTable.GetString172())
                                                Dim uptimeOutput As String = ReadStream(shellStream1)

                                                If uptimeOutput.Contains(StringTable.GetString124()) Then
                                                    shellStream1.WriteLine(password)
                                                    uptimeOutput += ReadStream(shellStream1)
                                                End If
                                                Console.WriteLine(uptimeOutput)
                                                Dim u As String = ParseUptime(uptimeOutput, username)

                                                ' The result is discarded. The call only validates
                                                ' the uptime text and throws FormatException before
                                                ' anything is saved for this host.
                                                TimeSpan.ParseExact(u, StringTable.GetString173(), Nothing)
                                                Dim compu As Object = ParselshwComputer(response, username, id_computer, u)
                                                Dim Bio As BIOS = ParselshwBios(response, username)

                                                Dim OS As IATOperatingSystem = ParselsOS(response, username)

                                                ' compu is typed Object, so these writes are
                                                ' resolved at run time; the CPU name and clock
                                                ' fields are overwritten with the BIOS brand, date
                                                ' and version.
                                                compu.Cpu_Name = Bio.Brand
                                                compu.Cpu_Current_Clock_Speed = Bio.BiosDate
                                                compu.Cpu_Max_Clock_Speed = Bio.Version


                                                Dim lAV As New List(Of Antivirus)
                                                ' Al primo giro work out OS

                                                ActiveDatabase.AddComputer(compu, lAV, id_computer, user2)
                                                ' CompId is looked up from the computer name just
                                                ' saved and keys every following Add call for this
                                                ' host.
                                                CompId = ActiveDatabase.Get_Last_Id_ComputerName(compu.Computer_Naming)
                                                Try
                                                    ' couldping is overwritten with the ping result for
                                                    ' the computer name, and the SNMP step for this
                                                    ' address later uses that value. When the first
                                                    ' stored entry is an address and the name does not
                                                    ' answer, the entry is replaced with the name.
                                                    couldping = My.Computer.Network.Ping(compu.Computer_Naming, 200)
                                                    If IsValidIp(hostVars(0).Value) And Not couldping Then
                                                        ActiveDatabase.UpdateTabVar(StringTable.GetString156(), Credential_String(i), compu.Computer_Naming, StringTable.GetString0())
                                                    End If
                                                Catch ex As Exception

                                                End Try

                                                'Work out users -------------


                                                If user2 IsNot Nothing Then ActiveDatabase.AddUser(CompId, user2.Username, user2.Domain, user2.DomainRole, user2.IP, id_computer, user2.LastPasswdSet, True)
                                                ' Connected sessions are recorded only when more
                                                ' than one user was listed.
                                                If userList.Count > 1 Then
                                                    ActiveDatabase.AddConnected(compu, id_computer)
                                                End If
                                                ActiveDatabase.AddOS(CompId, OS, id_computer)
                                                shellStream1.WriteLine(sudo & StringTable.GetString179())
                                                response = ReadStream(shellStream1)
                                                If response.Contains(StringTable.GetString124()) Then
                                                    shellStream1.WriteLine(password)
                                                    response = ReadStream(shellStream1)
                                                End If

                                                Console.WriteLine(response)

                                                ' CompId is converted implicitly to the String id
                                                ' parameter.
                                                Dim PhyDisk As List(Of PhysicalDisk) = ParsePhysicalDisk(response, CompId)

                                                ' Itera attraverso la lista e gestisci i valori
                                                For Each Ph As PhysicalDisk In PhyDisk
                                                    Try
                                                        ' Each disk is saved in its own Try, so one failure
                                                        ' does not stop the rest.
                                                        ActiveDatabase.AddPhysicalDisk(CompId, StringTable.GetString0(), Ph.FriendlyName.ToString(), Ph.MediaType.ToString(), Ph.SerialNumber.ToString(), Ph.FirmwareVersion.ToString(), Ph.Size.ToString(), id_computer)
                                                    Catch ex As Exception

                                                    End Try
                                                Next

                                                InstallCommand(StringTable.GetString180(), oSDistro, client, password, StringTable.GetString180(), sudo)

                                                shellStream1.WriteLine(sudo & StringTable.GetString181())
                                                response = ReadStream(shellStream1)
                                                If response.Contains(StringTable.GetString124()) Then
                                                    shellStream1.WriteLine(password)
                                                    response = ReadStream(shellStream1)
                                                End If


                                                ' Pull info Cpu 
                                                Console.WriteLine(response)
                                                ' Parselscpu also re-reads config and replaces
                                                ' ActiveDatabase, so AddProcessor and every later
                                                ' call run on the new instance.
                                                Dim CPU As Processor = Parselscpu(response, username)
                                                ActiveDatabase.AddProcessor(CompId, CPU.Id_Processor, CPU.Name, CPU.Availability, CPU.Architecture, CPU.CpuStatus, CPU.CurrentClockSpeed, CPU.MaxClockSpeed, CPU.L2CacheSize, id_computer)

                                                shellStream1.WriteLine(sudo & StringTable.GetString182())

                                                response = ReadStream(shellStream1)

                                                If response.Contains(StringTable.GetString124()) Then
                                                    shellStream1.WriteLine(password)
                                                    response = ReadStream(shellStream1)
                                                End If
                                                Console.WriteLine(response)
                                                Dim VGA As Video = ParselshwVGA(response, CompId)
                                                ' Val reads the leading number of the RAM text and
                                                ' ignores the rest, giving 0 when the text starts
                                                ' with a non-digit.
                                                ActiveDatabase.AddVideo(CompId, VGA.Name, Val(VGA.Ram), VGA.DriverVersion, VGA.DriverDate, id_computer)
                                                shellStream1.WriteLine(sudo & StringTable.GetString183())
                                                response = ReadStream(shellStream1)
                                                If response.Contains(StringTable.GetString124()) Then
                                                    shellStream1.WriteLine(password)
                                                    response = ReadStream(shellStream1)
                                                End If
                                                ' Text matching GetString184 is removed before disk
                                                ' parsing.
                                                response = Regex.Replace(response, StringTable.GetString184(), String.Empty)

                                                Console.WriteLine(response)
                                                ' Pull info Disco 

                                                Dim Disco As List(Of Disk) = ParseDisK(response, CompId)

                                                For Each DiskLIST As Disk In Disco

                                                    ' Disk.Size and Disk.Free are converted to Decimal
                                                    ' for AddDisk.
                                                    Dim disksize As Decimal = DiskLIST.Size
                                                    Dim diskfree As Decimal = DiskLIST.Free

                                                    ActiveDatabase.AddDisk(CompId, DiskLIST.Label, disksize, diskfree, id_computer)
                                                Next

                                                ' Pull info Service
                                                InstallCommand(StringTable.GetString185(), oSDistro, client, password, StringTable.GetString185(), sudo)

                                                ' The service and process listing commands are sent
                                                ' without the sudo prefix.
                                                shellStream1.WriteLine(StringTable.GetString186())
                                                response = ReadStream(shellStream1)

                                                If response.Contains(StringTable.GetString124()) Then
                                                    shellStream1.WriteLine(password)
                                                    response = ReadStream(shellStream1)
                                                End If
                                                Console.WriteLine(response)

                                                Dim serviceList As List(Of Service) = ParselsSystemD(response, CompId)

                                                ActiveDatabase.AddServices(CompId, serviceList, id_computer)

                                                'Fine info Service

                                                ' Pull info Process
                                                InstallCommand(StringTable.GetString187(), oSDistro, client, password, StringTable.GetString187(), sudo)

                                                shellStream1.WriteLine(StringTable.GetString188())
                                                response = ReadStream(shellStream1)
                                                If response.Contains(StringTable.GetString124()) Then
                                                    shellStream1.WriteLine(password)
                                                    response = ReadStream(shellStream1)
                                                End If
                                                Console.WriteLine(response)
                                                Dim Process As Object = ParselsProcess(response, CompId)
                                                For Each ProcessElement In Process
                                                    ActiveDatabase.AddProcess(CompId, ProcessElement, id_computer)
                                                Next
                                                ' Fine Process

                                                Dim softwareList

                                                ' The package listing depends on the distribution.
                                                ' Two names use GetString194 parsed by Parsedpkg;
                                                ' all others use GetString196 parsed by Parserpm,
                                                ' whose reply is not checked for a password prompt.
                                                If oSDistro = StringTable.GetString189() Or oSDistro = StringTable.GetString113() Then
                                                    InstallCommand(StringTable.GetString190(), oSDistro, client, password, StringTable.GetString191(), sudo)
                                                    InstallCommand(StringTable.GetString190(), oSDistro, client, password, StringTable.GetString192(), sudo)


                                                    InstallCommand(StringTable.GetString193(), oSDistro, client, password, StringTable.GetString192(), sudo)
                                                    shellStream1.WriteLine(StringTable.GetString194())
                                                    response = ReadStream(shellStream1)
                                                    If response.Contains(StringTable.GetString124()) Then
                                                        shellStream1.WriteLine(password)
                                                        response = ReadStream(shellStream1)
                                                    End If
                                                    Console.WriteLine(response)

                                                    softwareList = Parsedpkg(response, username)
                                                Else

                                                    InstallCommand(StringTable.GetString195(), oSDistro, client, password, StringTable.GetString195(), sudo)
                                                    shellStream1.WriteLine(StringTable.GetString196())
                                                    response = ReadStream(shellStream1)
                                                    softwareList = Parserpm(response, username)
                                                End If

                                                ' Both software calls receive the same list; the
                                                ' first also gets the process list, and the second
                                                ' gets the persistence setting and the subnet flag.
                                                ActiveDatabase.AddSoftwareAndProcessIfNotExists(id_computer, CompId, softwareList, Process)

                                                ActiveDatabase.AddSoftwareIfNotExists(CompId, id_computer, softwareList, config.Persistence, subnet)

                                            End Using
                                            ' After the first shell is closed, one distribution
                                            ' runs an extra command in its own shell; every
                                            ' distribution installs the GetString197 tool with its
                                            ' own package name.
                                            If oSDistro = StringTable.GetString117() Then


                                                InstallCommand(StringTable.GetString197(), oSDistro, client, password, StringTable.GetString198(), sudo)
                                                Using shellStream1 As ShellStream = client.CreateShellStream(StringTable.GetString122(), 100, 60, 800, 600, 1024)

                                                    shellStream1.WriteLine(StringTable.GetString199())
                                                    Console.WriteLine(ReadStream(shellStream1))

                                                End Using
                                            Else
                                                InstallCommand(StringTable.GetString197(), oSDistro, client, password, StringTable.GetString200(), sudo)
                                            End If

                                            ' Network data is read from a fresh shell, and
                                            ' GetString164 is sent first, as in the first shell.
                                            Using shellStream1 As ShellStream = client.CreateShellStream(StringTable.GetString132(), 100, 60, 800, 600, 1024)
                                                shellStream1.WriteLine(StringTable.GetString164())
                                                shellStream1.WriteLine(sudo & StringTable.GetString201())


                                                Dim response As String = ReadStream(shellStream1)
                                                If response.Contains(StringTable.GetString124()) Then
                                                    shellStream1.WriteLine(password)
                                                    response = ReadStream(shellStream1)
                                                End If
                                                Console.WriteLine(response)
                                                Dim nets As Object = ParseNetwork(response, CompId)
                                                For Each net As Network In nets
                                                    ActiveDatabase.AddNetwork(CompId, net.Name, StringTable.GetString79(), StringTable.GetString55(), net.IPAddress, net.IPSubnet, net.DefaultIPGateway, net.DNS, net.MACAddress, id_computer)
                                                Next

                                            End Using
                                            ' p is cleared after a successful host. Continue For
                                            ' moves on to the next credential group, so one
                                            ' address can be inventoried once for each matching
                                            ' credential.
                                            p = StringTable.GetString0()
                                            client.Disconnect()
                                            Console.WriteLine(StringTable.GetString202())
                                            Continue For
                                        Catch ex As Exception
                                            ' Any failure in the SSH block is logged with the user
                                            ' name, and the next credential group is tried.
                                            Console.WriteLine(Now & StringTable.GetString203() & username & StringTable.GetString204() & ex.Message)
                                            Continue For
                                        End Try



                                    End Using
                                End If
                            Else
                                Try


                                    ' Reverse-DNS lookup failures are ignored, so an unresolvable
                                    ' address changes nothing.
                                    Dim computerName As String = Dns.GetHostEntry(ip_address).HostName
                                    ActiveDatabase.RemoveConnected(computerName)
                                Catch ex As Exception

                                End Try

                            End If

                        Next


                        p = StringTable.GetString0()
                        ' Each community is decrypted and tried with v2c and, if that fails, with
                        ' v1. A v2c success jumps past the remaining communities and the v3 step.
                        ' The community itself is masked in the console output.
                        For Each passkey_v1_v2 In communities


                            If couldping Then
                                Console.WriteLine(Now & StringTable.GetString205() & "****" & StringTable.GetString206() & ip_address)
                                success_v1_v2 = ScanHostSmnp(ip_address, Encryptor.AES_Decrypt(passkey_v1_v2, pippa), SnmpVersion.Ver2, ListOfMIB)


                                If success_v1_v2 = True Then
                                    Console.WriteLine(Now & StringTable.GetString207() & "****" & StringTable.GetString206() & ip_address)

                                    GoTo V1V2ScanDone

                                End If

                                If Not success_v1_v2 Then
                                    Console.WriteLine(Now & StringTable.GetString208() & "****" & StringTable.GetString206() & ip_address)
                                    ' A v1 success does not leave the loop; the next community's
                                    ' v2c result replaces it.
                                    success_v1_v2 = ScanHostSmnp(ip_address, Encryptor.AES_Decrypt(passkey_v1_v2, pippa), SnmpVersion.Ver1, ListOfMIB)


                                End If
                            End If
                        Next
V1V2ScanDone:
                        ' v3 user names are tried only when no community succeeded. The v3 result
                        ' of ScanHostSmnp is not stored, so success_v1_v2 stays False and every v3
                        ' user is tried.
                        If Not success_v1_v2 Then
                            For Each v3User As String In v3Users

                                If couldping Then
                                    If Not success_v1_v2 Then
                                        Console.WriteLine(Now & StringTable.GetString209() & v3User & StringTable.GetString210() & ip_address)

                                        ScanHostSmnp(ip_address, v3User, SnmpVersion.Ver3, ListOfMIB)
                                    End If
                                    If success_v1_v2 = True Then

                                        Console.WriteLine(Now & StringTable.GetString207() & "****" & StringTable.GetString210() & ip_address)


                                        GoTo V3ScanDone
                                    End If
                                End If

                            Next
                        End If

V3ScanDone:
                    End If
                    ' pos counts the addresses visited in this range and matters only for the
                    ' single-address test above.
                    pos = pos + 1
                Next


            Next Range
            Catch ex As Exception
                Console.WriteLine(StringTable.GetString18() & ex.Message)
            Finally
                ' Runs on success and on exception, so the next pass is never blocked by a pass
                ' that failed.
                poller_occupato = False
            End Try

        End If


    End Sub

    ''' <summary>
    ''' Fetches each OID with an SNMPv3 GET after a discovery exchange. AuthPassword and
    ''' CryptoPassword are '|'-separated: field 0 picks the kind, field 2 the algorithm and field 4
    ''' the secret, and an unmatched algorithm leaves ap or cp as Nothing. The result maps each
    ''' requested OID to its value text. Any error prints a message and returns what was collected
    ''' so far.
    ''' </summary>
    <Obsolete>
    Private Function PullMibV3(requestOid, version, host, community, AuthPassword, CryptoPassword, Optional dataev = Nothing)
        Dim ap
        Dim cp
        If IsNothing(AuthPassword) = False Then
            Dim v = AuthPassword.ToString.Split("|"c)

            If v(0) = StringTable.GetString211() Then
                If v(2) = StringTable.GetString212() Then
                    ap = New MD5AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(v(4)))
                ElseIf v(2) = StringTable.GetString213() Then
                    ap = New SHA1AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(v(4)))
                ElseIf v(2) = StringTable.GetString214() Then
                    ap = New SHA256AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(v(4)))
                ElseIf v(2) = StringTable.GetString215() Then
                    ap = New SHA384AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(v(4)))
                ElseIf v(2) = StringTable.GetString216() Then
                    ap = New SHA512AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(v(4)))

                End If

            End If
        End If

        If IsNothing(CryptoPassword) = False Then
            Dim v = CryptoPassword.ToString.Split("|"c)

            If v(0) = StringTable.GetString217() Then
                If v(2) = StringTable.GetString218() Then
                    ' The privacy provider wraps the authentication provider, so the auth part
                    ' must be parsed first.
                    cp = New AESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(v(4)), ap)


                End If
                If v(2) = StringTable.GetString219() Then
                    cp = New DESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(v(4)), ap)


                End If

                If v(2) = StringTable.GetString220() Then
                    cp = New AES256PrivacyProvider(New Lextm.SharpSnmpLib.OctetString(v(4)), ap)


                End If
            End If
        End If

        Dim dizzionario As New Dictionary(Of SnmpSharpNet.Oid, String)

        ' Discovery obtains the report that every request in the loop reuses. All exchanges use
        ' port 161 with a 60-second timeout.
        Dim x = Lextm.SharpSnmpLib.Messaging.Messenger.GetNextDiscovery(SnmpType.GetRequestPdu)

        Try
            Dim report = x.GetResponse(60000, New System.Net.IPEndPoint(Net.IPAddress.Parse(host), 161))

            For Each item2 In requestOid

                Dim variables = New List(Of Variable)
                variables.Add(New Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(item2.ToString())))

                ' For v3, community is sent as the user name OctetString.
                Dim request = New GetRequestMessage(
                                            version,
                                            Messenger.NextMessageId,
                                            Messenger.NextRequestId,
                                            New Lextm.SharpSnmpLib.OctetString(community.ToString()),
                                            variables, cp, Messenger.MaxMessageSize, report
                                           )

                Dim response = request.GetResponse(60000, New System.Net.IPEndPoint(Net.IPAddress.Parse(host), 161))
                If response.Pdu.ErrorStatus.ToInt32() <> 0 Then
                    Throw ErrorException.Create(StringTable.GetString221(), Net.IPAddress.Parse(host), response)
                End If
                Dim oid3 = New SnmpSharpNet.Oid(item2.ToString())
                ' Dictionary.Add throws on a repeated OID, and the Catch then ends the whole loop.
                dizzionario.Add(oid3, response.Pdu.Variables(0).Data.ToString())

                ' With dataev given, values other than GetString222, GetString0 and GetString223
                ' are also saved with AddOID under that date.
                If dataev IsNot Nothing And response.Pdu.Variables(0).Data.ToString() <> StringTable.GetString222() And response.Pdu.Variables(0).Data.ToString() <> StringTable.GetString0() And response.Pdu.Variables(0).Data.ToString() <> StringTable.GetString223() Then
                    ActiveDatabase.AddOID(host, item2, response.Pdu.Variables(0).Data.ToString(), dataev)
                    Console.WriteLine(StringTable.GetString224(), item2, response.Pdu.Variables(0).Data.ToString())
                End If

            Next
        Catch ex As Exception
            Console.WriteLine(Now() & StringTable.GetString225() & ex.Message)
            Return dizzionario
        End Try

        Return dizzionario
    End Function

    ''' <summary>
    ''' Sends one GET-NEXT per requested OID and stores the returned value under the requested OID,
    ''' not the OID the agent answered with. Values equal to GetString226 are dropped, and an agent
    ''' error or timeout prints a message and returns what has been gathered.
    ''' </summary>
    Private Function PullMibV2V1(requestOid, version, host, community)

        Dim dizzionario As New Dictionary(Of SnmpSharpNet.Oid, String)
        Try

            For Each item2 In requestOid
                Dim variables = New List(Of Variable)
                variables.Add(New Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(item2.ToString())))

                Dim request = New GetNextRequestMessage(
                                            0,
                                            version,
                                            New Lextm.SharpSnmpLib.OctetString(community.ToString()),
                                            variables
                                        )

                Dim response = request.GetResponse(60000, New System.Net.IPEndPoint(Net.IPAddress.Parse(host), 161))
                If response.Pdu.ErrorStatus.ToInt32() <> 0 Then
                    Throw ErrorException.Create(StringTable.GetString221(), Net.IPAddress.Parse(host), response)
                End If
                ' A failing Add, such as a repeated OID, skips only that entry, unlike the v3
                ' path.
                If response.Pdu.Variables(0).Data.ToString() <> StringTable.GetString226() Then
                    Try
                        Dim oid3 = New SnmpSharpNet.Oid(item2.ToString())
                        dizzionario.Add(oid3, response.Pdu.Variables(0).Data.ToString())

                    Catch ex As Exception

                    End Try


                End If

            Next
        Catch ex As Exception
            Console.WriteLine(Now() & StringTable.GetString225() & ex.Message)
            Return dizzionario
        End Try


        Return dizzionario

    End Function
    ''' <summary>
    ''' Sends the whole OID array as one GetNext and saves each returned pair with AddOID, stamped
    ''' with data_now when given. It stops at the first GetString228 value and, when check equals
    ''' GetString230, at the first non-numeric value. It returns True when at least one value was
    ''' saved, and False when no reply arrived.
    ''' </summary>
    Private Function PullMib(requestOid, version, host, community, Optional data_now = Nothing, Optional check = Nothing)

        Dim work_done As Boolean = False
        Dim requestData As System.Collections.Generic.Dictionary(Of SnmpSharpNet.Oid, AsnType)
        Dim data_sended As DateTime = Now
        ' data_now <> Nothing compares against the default value, so only a supplied date replaces
        ' Now.
        If data_now <> Nothing Then
            data_sended = CDate(data_now)
        End If
        Dim obj As New SimpleSnmp(host, community)
        requestData = obj.GetNext(version, requestOid)
        If requestData IsNot Nothing Then
            For Each sint In requestData
                If sint.Value.ToString() = StringTable.GetString228() Then
                    Exit For
                End If

                Console.WriteLine(StringTable.GetString229(), sint.Key.ToString(), SnmpConstants.GetTypeName(sint.Value.Type), sint.Value.ToString())

                If check = StringTable.GetString230() Then
                    If Not IsNumeric(sint.Value) Then
                        Exit For
                    End If
                End If


                ActiveDatabase.AddOID(host, sint.Key.ToString(), sint.Value.ToString(), data_sended)
                work_done = True

            Next


        End If

        Return work_done


    End Function
    ''' <summary>
    ''' Behaves exactly like PullMib.
    ''' </summary>
    Private Function PullMibNew(requestOid, version, host, community, Optional data_now = Nothing, Optional check = Nothing)

        Dim work_done As Boolean = False
        Dim requestData As System.Collections.Generic.Dictionary(Of SnmpSharpNet.Oid, AsnType)
        Dim data_sended As DateTime = Now
        If data_now <> Nothing Then
            data_sended = CDate(data_now)
        End If
        Dim obj As New SimpleSnmp(host, community)
        requestData = obj.GetNext(version, requestOid)
        If requestData IsNot Nothing Then
            For Each sint In requestData
                If sint.Value.ToString() = StringTable.GetString228() Then
                    Exit For
                End If

                Console.WriteLine(StringTable.GetString229(), sint.Key.ToString(), SnmpConstants.GetTypeName(sint.Value.Type), sint.Value.ToString())

                If check = StringTable.GetString230() Then
                    If Not IsNumeric(sint.Value) Then
                        Exit For
                    End If
                End If


                ActiveDatabase.AddOID(host, sint.Key.ToString(), sint.Value.ToString(), data_sended)
                work_done = True

            Next


        End If

        Return work_done


    End Function


    ''' <summary>
    ''' Like PullMib without the date or numeric check; it prints GetString231 when no reply
    ''' arrives.
    ''' </summary>
    Private Function PullProcessor(requestOid, version, host, community)
        Dim work_done As Boolean = False

        Dim data_sended As DateTime = Now
        Dim obj As New SimpleSnmp(host, community)
        Dim requestData As System.Collections.Generic.Dictionary(Of SnmpSharpNet.Oid, AsnType) = obj.GetNext(version, requestOid)

        If requestData IsNot Nothing Then
            For Each sint In requestData
                If sint.Value.ToString() = StringTable.GetString228() Then
                    Exit For
                End If
                Console.WriteLine(StringTable.GetString229(), sint.Key.ToString(), SnmpConstants.GetTypeName(sint.Value.Type), sint.Value.ToString())
                ActiveDatabase.AddOID(host, sint.Key.ToString(), sint.Value.ToString(), data_sended)
                work_done = True
            Next


        Else
            Console.WriteLine(Now() & StringTable.GetString231())
        End If

        Return work_done

    End Function

    ''' <summary>
    ''' Wraps the value in single quotes and turns each embedded quote into '\'' so the shell reads
    ''' it literally; for example, it's becomes 'it'\''s'. Nothing becomes ''.
    ''' </summary>
    Private Function ShellQuote(value As String) As String
        If value Is Nothing Then value = String.Empty
        Return "'" & value.Replace("'", "'\''") & "'"
    End Function

    ''' <summary>
    ''' Replaces every GetString158 with GetString232 and trims whitespace; Nothing is returned
    ''' unchanged.
    ''' </summary>
    Private Function Escape(str As String) As String
        If str Is Nothing Then Return str

        Return str.Replace(StringTable.GetString158(), StringTable.GetString232()).Trim()

    End Function


    ''' <summary>
    ''' Probes one host over SNMP and records it. It reads the system group, classifies the device
    ''' into a Name and icon number from the returned identifiers and saves it with AddSMNP when a
    ''' description exists. It then walks memory, processor, interface, storage, disk and printer
    ''' tables, using ListOfMIB vendor overrides as fallback. It returns True at the end or when the
    ''' three identifiers are all numeric, and False on the Exit Function paths.
    ''' </summary>
    Public Function ScanHostSmnp(IP As String, comunity As String, Version As SnmpVersion, MIB As List(Of MIB)) As Boolean
        ' icon starts at 13. The classification rules below overwrite it in order, so the last
        ' matching rule decides.
        Dim icon As Integer = 13
        Dim host = IP
        Dim community_string = comunity
        Dim stringa As New List(Of String)
        Dim dict As New Dictionary(Of SnmpSharpNet.Oid, String)
        Dim data_now = Now
        SystemOID(stringa)
        Dim requestOid = stringa.ToArray()

        ' For v3, comunity is the user name, and its auth and privacy settings come from the
        ' database.
        Dim AuthPass As String = ActiveDatabase.GetSNMPAuth(comunity)
        Dim CryptoPass As String = ActiveDatabase.GetSNMPPriv(comunity)
        Dim obj2 As New SimpleSnmp(host, community_string)
        ' obj2 is used only for this validity check; requests go through the Pull functions.
        If Not obj2.Valid Then
            Console.WriteLine(StringTable.GetString233())
            Exit Function
        End If

        If Version = SnmpVersion.Ver1 Or Version = SnmpVersion.Ver2 Then
            dict = PullMibV2V1(requestOid, Version, host, comunity)
        Else
            ' v1 and v2c send GET-NEXT on the bare OIDs, while v3 sends GET on the same OIDs with
            ' '.0' appended.
            dict = PullMibV3(requestOid.Select(Function(o) o & ".0").ToArray(), Version, host, comunity, AuthPass, CryptoPass)
        End If

        Dim Name As String = StringTable.GetString55()
        Dim Description As String = StringTable.GetString0()
        Dim NamingSnmp As String = StringTable.GetString0()
        Dim object_identifier As String = StringTable.GetString0()
        Dim contact As String = StringTable.GetString0()
        Dim OIDCheck As String = StringTable.GetString0()
        Dim location As String = StringTable.GetString0()
        Dim uptime As String = StringTable.GetString0()
        Dim ID_computer As String = StringTable.GetString0()
        If dict IsNot Nothing Then
            ' An empty reply ends the probe and returns False.
            If dict.Count = 0 Then
                Console.WriteLine(Now & StringTable.GetString234())
                Exit Function
            End If

            For Each sint In dict

                If sint.Value.ToString = StringTable.GetString228() Then
                    Console.WriteLine(Now & StringTable.GetString288())
                    Continue For
                End If

                If sint.Key.ToString() = StringTable.GetString235() Or sint.Key.ToString() = StringTable.GetString236() Then

                    NamingSnmp = sint.Value.ToString
                    ' object_identifier is the first dot-separated part of the value after
                    ' GetString237 is removed; when it is numeric, it is looked up as a vendor
                    ' description.
                    object_identifier = NamingSnmp.Replace(StringTable.GetString237(), StringTable.GetString0()).Split("."c)(0)

                    If IsNumeric(object_identifier) Then
                        OIDCheck = ActiveDatabase.GetOIDDescription(object_identifier)
                    Else
                        OIDCheck = StringTable.GetString0()

                    End If
                End If

                ' And binds tighter than Or, so the first key matches whatever its value, and the
                ' second only when the value differs from GetString223. The same grouping applies
                ' to the tests below.
                If sint.Key.ToString() = StringTable.GetString238() Or sint.Key.ToString() = StringTable.GetString239() And sint.Value <> StringTable.GetString223() Then
                    Description = sint.Value.ToString
                End If

                If sint.Key.ToString() = StringTable.GetString240() Or sint.Key.ToString() = StringTable.GetString241() And sint.Value <> StringTable.GetString223() Then
                    ID_computer = sint.Value.ToString
                    ' An ID that starts with GetString242 and has at least ten dot-separated parts
                    ' has part 6 looked up, replacing OIDCheck from the naming value.
                    If ID_computer.StartsWith(StringTable.GetString242()) Then
                        Dim ar_dot = ID_computer.Split("."c)
                        If ar_dot.Count >= 10 Then
                            OIDCheck = ActiveDatabase.GetOIDDescription(ar_dot(6))
                        End If

                    End If
                End If


                If sint.Key.ToString() = StringTable.GetString243() And sint.Value <> StringTable.GetString223() Then
                    contact = sint.Value.ToString
                End If


                If sint.Key.ToString() = StringTable.GetString244() And sint.Value <> StringTable.GetString223() Then
                    contact = sint.Value.ToString
                End If


                If sint.Key.ToString() = StringTable.GetString245() Or sint.Key.ToString() = StringTable.GetString246() And sint.Value <> StringTable.GetString223() Then
                    location = sint.Value.ToString
                End If

                If sint.Key.ToString() = StringTable.GetString247() Or sint.Key.ToString() = StringTable.GetString248() And sint.Value <> StringTable.GetString223() Then
                    uptime = sint.Value.ToString
                End If

                ' Classification runs on every dictionary entry with whatever values are known so
                ' far, and later tests override earlier ones. For example, an ID matching both the
                ' GetString274 and GetString276 tests ends with icon 0.
                If OIDCheck.ToLower = StringTable.GetString249() Then
                    Name = StringTable.GetString250()
                    icon = 10

                End If

                If OIDCheck.ToLower.Contains(StringTable.GetString251()) Or ID_computer.ToLower.Contains(StringTable.GetString252()) Then
                    Name = StringTable.GetString253()
                    icon = 5

                End If

                If OIDCheck.ToLower.Contains(StringTable.GetString254()) Then
                    Name = StringTable.GetString255()
                    icon = 12

                End If

                If OIDCheck.ToLower.Contains(StringTable.GetString256()) And ID_computer.ToLower.Contains(StringTable.GetString257()) Then
                    Name = StringTable.GetString258()
                    icon = 4

                End If
                If ID_computer.ToLower.Contains(StringTable.GetString259()) Or ID_computer.ToLower.Contains(StringTable.GetString260()) Or ID_computer.ToLower.Contains(StringTable.GetString261()) Then

                    Name = StringTable.GetString262()
                    icon = 9


                End If

                If ID_computer.ToLower.Contains(StringTable.GetString263()) Or ID_computer.ToLower.Contains(StringTable.GetString264()) Or ID_computer.ToLower.Contains(StringTable.GetString265()) Or ID_computer.ToLower.Contains(StringTable.GetString266()) Then

                    Name = StringTable.GetString267()
                    icon = 3


                End If

                If ID_computer.ToLower.Contains(StringTable.GetString268()) Or ID_computer.ToLower.Contains(StringTable.GetString269()) Or ID_computer.ToLower.Contains(StringTable.GetString270()) Or ID_computer.ToLower.Contains(StringTable.GetString271()) Or ID_computer.ToLower.Contains(StringTable.GetString272()) Or Description.ToLower.Contains(StringTable.GetString268()) Then

                    Name = StringTable.GetString273()
                    icon = 6


                End If

                If ID_computer.ToLower.Contains(StringTable.GetString274()) Then

                    Name = StringTable.GetString275()
                    icon = 8


                End If


                If ID_computer.ToLower.Contains(StringTable.GetString276()) Then


                    Name = StringTable.GetString277()
                    icon = 0

                End If


                If ID_computer.ToLower.Contains(StringTable.GetString278()) Or ID_computer.ToLower.Contains(StringTable.GetString279()) Then

                    Name = StringTable.GetString280()
                    icon = 2


                End If

                If ID_computer.ToLower.Contains(StringTable.GetString281()) Or ID_computer.ToLower.Contains(StringTable.GetString282()) Then

                    Name = StringTable.GetString280()
                    icon = 7

                End If

                If ID_computer.ToLower.Contains(StringTable.GetString283()) Or ID_computer.ToLower.Contains(StringTable.GetString284()) Then

                    Name = StringTable.GetString285()
                    icon = 11

                End If
                ' Only the icon changes here; Name keeps its earlier value.
                If ID_computer.ToLower.Contains(StringTable.GetString286()) Or ID_computer.ToLower.Contains(StringTable.GetString287()) Or Description.ToLower.Contains(StringTable.GetString286()) Or Description.ToLower.Contains(StringTable.GetString287()) Then

                    icon = 14

                End If
            Next

            ' When description, identifier and ID are all numeric, the probe stops with True and
            ' nothing is saved.
            If IsNumeric(Description) And IsNumeric(object_identifier) And IsNumeric(ID_computer) Then
                Return True
            End If

            ' Saved before the table walks; the printer step may save the same host again with a
            ' different Name.
            If Description.Length > 0 Then
                ActiveDatabase.AddSMNP(NamingSnmp, Description.ToUpper, object_identifier, OIDCheck, ID_computer, uptime, contact, location, Name, icon, host)

            End If

            Dim alreadyExists As Integer = ActiveDatabase.AlreadyExist(TableList.Smnp, StringTable.GetString289() & Escape(Description) & StringTable.GetString290() & Escape(NamingSnmp) & StringTable.GetString158(), Nothing)

        Else
            Console.WriteLine(Now & StringTable.GetString234())
            Exit Function

        End If

        requestOid = Nothing

        stringa.Clear()
        ' The memory OIDs are tried first. If nothing was stored, the vendor override of type
        ' GetString291 for OIDCheck is tried.
        memoryUnixOID(stringa)
        requestOid = stringa.ToArray()


        Dim risultato As Boolean = False


        ' For v3, success means any value differs from GetString222; for v1 and v2c it is
        ' PullMib's saved-something flag.
        If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
            risultato = PullMib(requestOid, Version, host, community_string, data_now)

        Else
            dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

            For Each sint2 In dict
                If sint2.Value <> StringTable.GetString222() Then
                    risultato = True
                End If
            Next
        End If
        If risultato = False Then
            stringa.Clear()
            stringa = OverrideMibOID(stringa, StringTable.GetString291(), OIDCheck, 1)
            requestOid = stringa.ToArray()


            If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                risultato = PullMib(requestOid, Version, host, community_string, data_now)

            Else
                dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                For Each sint2 In dict
                    If sint2.Value <> StringTable.GetString222() Then
                        risultato = True
                    End If
                Next
            End If
        End If

        requestOid = Nothing
        stringa.Clear()
        ' execute get on processor

        Dim numero_processor As Integer = 0
        ' Processor load is probed at indexes 768–832. Each index tries the standard OID, then
        ' index sd − 768 + 1 (1–65), then the vendor override, and numero_processor counts the
        ' indexes where any attempt succeeded. For v3, risultato is only ever set to True in this
        ' loop, so after the first hit every later index counts.
        For sd As Integer = 768 To 832

            stringa = ProcessorLoadOID(sd)
            requestOid = stringa.ToArray()

            If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                risultato = PullMib(requestOid, Version, host, community_string, data_now)

            Else
                dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                For Each sint2 In dict
                    If sint2.Value <> StringTable.GetString222() Then
                        risultato = True
                    End If
                Next
            End If
            If risultato = False Then
                stringa = ProcessorLoadOID(sd - 768 + 1)
                requestOid = stringa.ToArray()


                If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                    risultato = PullMib(requestOid, Version, host, community_string, data_now)

                Else
                    dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                    For Each sint2 In dict
                        If sint2.Value <> StringTable.GetString222() Then
                            risultato = True
                        End If
                    Next
                End If
            End If

            If risultato = False Then
                stringa.Clear()
                stringa = OverrideMibOID(stringa, StringTable.GetString292(), OIDCheck, sd - 768)
                requestOid = stringa.ToArray()

                If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                    risultato = PullMib(requestOid, Version, host, community_string, data_now)

                Else
                    dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                    For Each sint2 In dict
                        If sint2.Value <> StringTable.GetString222() Then
                            risultato = True
                        End If
                    Next
                End If
            End If

            If risultato Then
                numero_processor = numero_processor + 1
            End If

        Next
        requestOid = Nothing
        stringa.Clear()

        ' The bound is inclusive, so one index more than the count is queried; two processors give
        ' 768, 769 and 770.
        For i As Integer = 768 To 768 + numero_processor
            stringa = DeviceProcessorOID(i)
            requestOid = stringa.ToArray()

            If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                risultato = PullMib(requestOid, Version, host, community_string, data_now)

            Else
                dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                For Each sint2 In dict
                    If sint2.Value <> StringTable.GetString222() Then
                        risultato = True
                    End If
                Next
            End If

            If risultato = False Then
                stringa = DeviceProcessorOID(i - 768 + 1)
                requestOid = stringa.ToArray()


                If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                    risultato = PullMib(requestOid, Version, host, community_string, data_now)

                Else
                    dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                    For Each sint2 In dict
                        If sint2.Value <> StringTable.GetString222() Then
                            risultato = True
                        End If
                    Next
                End If
            End If

            If risultato = False Then
                stringa.Clear()
                stringa = OverrideMibOID(stringa, StringTable.GetString292(), OIDCheck, i - 768)
                requestOid = stringa.ToArray()


                If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                    risultato = PullMib(requestOid, Version, host, community_string, data_now)

                Else
                    dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                    For Each sint2 In dict
                        If sint2.Value <> StringTable.GetString222() Then
                            risultato = True
                        End If
                    Next
                End If
            End If

        Next

        requestOid = Nothing
        stringa.Clear()

        ' Interfaces 1–256 are queried, each with a vendor-override fallback of type GetString293;
        ' results are kept only through what PullMib saves.
        For i As Integer = 1 To 256
            stringa = InterfaceOID(i)
            requestOid = stringa.ToArray()

            If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                risultato = PullMib(requestOid, Version, host, community_string, data_now)

            Else
                dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                For Each sint2 In dict
                    If sint2.Value <> StringTable.GetString222() Then
                        risultato = True
                    End If
                Next
            End If

            If risultato = False Then
                stringa.Clear()
                stringa = OverrideMibOID(stringa, StringTable.GetString293(), OIDCheck, i)
                requestOid = stringa.ToArray()


                If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                    risultato = PullMib(requestOid, Version, host, community_string, data_now)

                Else
                    dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                    For Each sint2 In dict
                        If sint2.Value <> StringTable.GetString222() Then
                            risultato = True
                        End If
                    Next
                End If
            End If
        Next

        requestOid = Nothing
        stringa.Clear()

        ' Storage entries 1–256 are queried without a fallback.
        For i As Integer = 1 To 256
            stringa = StorageOID(i)
            requestOid = stringa.ToArray()

            If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                risultato = PullMib(requestOid, Version, host, community_string, data_now)

            Else
                dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                For Each sint2 In dict
                    If sint2.Value <> StringTable.GetString222() Then
                        risultato = True
                    End If
                Next
            End If
        Next

        requestOid = Nothing
        stringa.Clear()
        ' The device table is queried again across 768–832 without a fallback.
        For i As Integer = 768 To 832
            stringa = DeviceProcessorOID(i)
            requestOid = stringa.ToArray()

            If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                risultato = PullMib(requestOid, Version, host, community_string, data_now)

            Else
                dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                For Each sint2 In dict
                    If sint2.Value <> StringTable.GetString222() Then
                        risultato = True
                    End If
                Next
            End If
        Next

        requestOid = Nothing
        stringa.Clear()
        ' DeviceEthOID and DeviceDiskOID build the same two OIDs as DeviceProcessorOID, so these
        ' loops query the same table at index ranges 1025–1089 and 1552–1588.
        For i As Integer = 1025 To 1089
            stringa = DeviceEthOID(i)
            requestOid = stringa.ToArray()

            If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                risultato = PullMib(requestOid, Version, host, community_string, data_now)

            Else
                dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                For Each sint2 In dict
                    If sint2.Value <> StringTable.GetString222() Then
                        risultato = True
                    End If
                Next
            End If
        Next

        requestOid = Nothing
        stringa.Clear()
        For i As Integer = 1552 To 1588
            stringa = DeviceDiskOID(i)
            requestOid = stringa.ToArray()

            If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                risultato = PullMib(requestOid, Version, host, community_string, data_now)

            Else
                dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                For Each sint2 In dict
                    If sint2.Value <> StringTable.GetString222() Then
                        risultato = True
                    End If
                Next
            End If

        Next

        requestOid = Nothing
        stringa.Clear()
        ' Disk entries 1552–1616 are queried with the four DiskOID columns.
        For i As Integer = 1552 To 1616
            stringa = DiskOID(i)
            requestOid = stringa.ToArray()

            If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                risultato = PullMib(requestOid, Version, host, community_string, data_now)

            Else
                dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                For Each sint2 In dict
                    If sint2.Value <> StringTable.GetString222() Then
                        risultato = True
                    End If
                Next
            End If

        Next

        requestOid = Nothing

        stringa.Clear()

        ' Printer indexes 0–8 are queried. If the device is still unclassified (Name is
        ' GetString55) and any printer OID answers, it is saved with Name GetString273 and icon 6,
        ' and the IP becomes the description when that is blank. This happens at most once,
        ' because Name changes.
        For i As Integer = 0 To 8
            stringa = PrinterOID(i)
            requestOid = stringa.ToArray()

            If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
                risultato = PullMib(requestOid, Version, host, community_string, data_now)

            Else
                dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

                For Each sint2 In dict
                    If sint2.Value <> StringTable.GetString222() Then
                        risultato = True
                    End If
                Next
            End If
            If Name = StringTable.GetString55() And risultato = True Then

                Name = StringTable.GetString273()
                icon = 6
                If Trim(Description).Length() = 0 Then
                    Description = IP
                End If
                ActiveDatabase.AddSMNP(NamingSnmp, Description.ToUpper, object_identifier, OIDCheck, ID_computer, uptime, contact, location, Name, icon, host)

            End If

        Next

        ' stringa still holds the last printer OIDs, so these two requests send that list with
        ' GetString294 added, then with GetString295 added as well.
        stringa.Add(StringTable.GetString294())
        requestOid = stringa.ToArray()
        If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
            risultato = PullMib(requestOid, Version, host, community_string, data_now)

        Else
            dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)

            For Each sint2 In dict
                If sint2.Value <> StringTable.GetString222() Then
                    risultato = True
                End If
            Next
        End If

        stringa.Add(StringTable.GetString295())
        requestOid = stringa.ToArray()

        If Version = SnmpVersion.Ver2 Or Version = SnmpVersion.Ver1 Then
            risultato = PullMib(requestOid, Version, host, community_string, data_now)

        Else
            dict = PullMibV3(requestOid, Version, host, comunity, AuthPass, CryptoPass, data_now)
            For Each sint2 In dict
                If sint2.Value <> StringTable.GetString222() Then
                    risultato = True
                End If
            Next

        End If
        ' Every path that reaches this point has a non-Nothing dict, so it returns True.
        If Not dict Is Nothing Then
            Return True
        End If

    End Function

    ''' <summary>
    ''' Writes to the console and to the database console log with source GetString296 and the
    ''' current Unix time; ActiveDatabase must already be set.
    ''' </summary>
    Private Sub ConsoleLog(stringa As String)


        'Write Console Message
        Console.WriteLine(stringa)

        ' Write Console log
        ActiveDatabase.WriteConsoleLog(stringa, StringTable.GetString296(), ManagementDate.DateTimeToEpoch(Now))

    End Sub


    Private Function ToInt(addr As String) As Long
        Dim reversedIPAsUInt As Long
        Try

            Dim address As Long = Net.IPAddress.Parse(addr).Address
            Dim Valore As Integer = BitConverter.ToInt32(BitConverter.GetBytes(address), 0)
            Dim reversedIP As Integer = Net.IPAddress.HostToNetworkOrder(Valore)
            reversedIPAsUInt = CLng(BitConverter.ToUInt32(BitConverter.GetBytes(reversedIP), 0))

        Catch ex As Exception
            Throw
        End Try
        Return reversedIPAsUInt
    End Function

    ''' <summary>
    ''' Requests GetString299 plus the key and returns True when a returned line reads
    ''' year-month-day on or after today. It uses TLS 1.2, the system proxy and default credentials,
    ''' with a 30-second timeout. When the request fails and no_internet_chk is False, it reloads
    ''' config, re-creates ActiveDatabase and returns False. When no_internet_chk is True, it logs
    ''' and returns True.
    ''' </summary>
    Public Function VerificaKey(mail As String, Optional no_internet_chk As Boolean = False) As Boolean
        Dim url As String = StringTable.GetString299() + mail
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)

        ' Sets the use of default system proxy settings
        Dim myProxy As IWebProxy = WebRequest.GetSystemWebProxy()
        request.Proxy = myProxy

        ' Sets the credentials of the HTTP request
        request.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials

        ' Sets the credentials of the HTTP request for the server
        request.Credentials = CredentialCache.DefaultNetworkCredentials

        ' Sets the Timeout value to 30 seconds
        request.Timeout = 30000
        Dim resp As IO.Stream

        Try
            resp = request.GetResponse.GetResponseStream
        Catch ex As Exception
            If no_internet_chk = False Then
                config = dbpw.GetConfig()
                If config.MSSqlIstance.ToString().Length > 0 And config.SQLUser.Length > 0 Then
                    ActiveDatabase = Database.GetInstance(True, config)
                Else
                    ActiveDatabase = Database.GetInstance(False, config)
                End If

                ActiveDatabase.GetTabVar(StringTable.GetString300(), StringTable.GetString301())
                Console.WriteLine(Now() & StringTable.GetString302())
                CommonLibrary.Logger.Log(Logger.ErrorLevel.Success, StringTable.GetString303(), 150)

                Return False
            Else
                Console.WriteLine(Now() & StringTable.GetString302())
                CommonLibrary.Logger.Log(Logger.ErrorLevel.Success, StringTable.GetString303(), 150)
                Return True
            End If

        End Try
        Using reader As New IO.StreamReader(resp)
            Dim line As String = StringTable.GetString0()

            ' The first line that is Nothing, empty, GetString20, GetString304 or numeric returns
            ' False. A past date moves on to the next line, and the end of the stream ends the
            ' loop with False.
            While line IsNot Nothing
                line = reader.ReadLine()
                If line IsNot Nothing And line <> StringTable.GetString20() And line <> StringTable.GetString304() And IsNumeric(line) = False And line <> StringTable.GetString0() Then ' controllo che non sia una riga vuota
                    Dim ar As String() = line.ToString.Split("-"c)

                    ' Accedi alle parti separate
                    Dim anno As String = ar(0)
                    Dim mese As String = ar(1)
                    ' The day is the part of the third piece before the first space, so any
                    ' trailing time is ignored.
                    Dim arr2 As String() = ar(2).ToString.Split(" "c)
                    ' The string parts are compared numerically with the current date parts. A
                    ' later year returns True at once; an equal year falls through to the month
                    ' and then the day.
                    If anno > Now.Year Then
                        Return True
                    End If
                    If mese > Now.Month And anno = Now.Year Then
                        Return True
                    End If
                    If arr2(0) >= Now.Day And mese = Now.Month And anno = Now.Year Then
                        Return True
                    End If


                Else
                    Return False
                End If
            End While
        End Using



        Return False
    End Function
    ''' <summary>
    ''' Appends eleven system-group OIDs to the given list and returns that same list; ScanHostSmnp
    ''' reads its results by the keys GetString235, 238, 240, 243, 245 and 247.
    ''' </summary>
    Public Function SystemOID(requestOid As List(Of String))
        requestOid.Add(StringTable.GetString235())
        requestOid.Add(StringTable.GetString240())
        requestOid.Add(StringTable.GetString243())
        requestOid.Add(StringTable.GetString245())
        requestOid.Add(StringTable.GetString238())
        requestOid.Add(StringTable.GetString247())
        requestOid.Add(StringTable.GetString305())
        requestOid.Add(StringTable.GetString306())
        requestOid.Add(StringTable.GetString307())
        requestOid.Add(StringTable.GetString308())
        requestOid.Add(StringTable.GetString309())

        Return requestOid
    End Function
    ''' <summary>
    ''' Appends four memory OIDs to the given list and returns it.
    ''' </summary>
    Public Function memoryUnixOID(requestOid As List(Of String))
        requestOid.Add(StringTable.GetString310())
        requestOid.Add(StringTable.GetString311())
        requestOid.Add(StringTable.GetString312())
        requestOid.Add(StringTable.GetString313())
        Return requestOid
    End Function
    ''' <summary>
    ''' Appends two OIDs to the given list and returns it.
    ''' </summary>
    Public Function memoryHPOID(requestOid As List(Of String))

        requestOid.Add(StringTable.GetString314())
        requestOid.Add(StringTable.GetString315())

        Return requestOid
    End Function
    ''' <summary>
    ''' Adds the NewOID of every ListOfMIB entry whose Type and Vendor match. A NewOID ending in
    ''' GetString316 gets counter appended, so counter 3 adds NewOID followed by '3'. When nothing
    ''' matches, the list is returned unchanged and the request that follows is empty.
    ''' </summary>
    Public Function OverrideMibOID(requestOid As List(Of String), Type As String, Vendor As String, Optional counter As Integer = 0)
        For Each mibEntry As MIB In ListOfMIB
            If mibEntry.Type = Type And mibEntry.Vendor = Vendor Then
                Dim append As String = mibEntry.NewOID
                If mibEntry.NewOID.EndsWith(StringTable.GetString316()) Then
                    append = mibEntry.NewOID & CStr(counter)
                End If
                requestOid.Add(append)

            End If
        Next
        Return requestOid
    End Function
    ''' <summary>
    ''' Builds nine column OIDs, each suffixed with the interface index x.
    ''' </summary>
    Public Function InterfaceOID(x As Integer)
        Return New List(Of String) From {
            StringTable.GetString317() & x,
            StringTable.GetString318() & x,
            StringTable.GetString319() & x,
             StringTable.GetString320() & x,
             StringTable.GetString321() & x,
             StringTable.GetString322() & x,
             StringTable.GetString323() & x,
             StringTable.GetString324() & x,
             StringTable.GetString325() & x
    }
    End Function
    ''' <summary>
    ''' Builds three storage OIDs suffixed with x.
    ''' </summary>
    Public Function StorageOID(x As Integer)
        Return New List(Of String) From {
            StringTable.GetString326() & x,
            StringTable.GetString327() & x,
            StringTable.GetString328() & x
    }
    End Function

    ''' <summary>
    ''' x is ignored, and the two OIDs are fixed.
    ''' </summary>
    Public Function BuildFanOids(x As Integer)
        Return New List(Of String) From {
            StringTable.GetString329(),
            StringTable.GetString330()
    }
    End Function
    Public Function PrinterOID(x As Integer)
        Return New List(Of String) From {
            StringTable.GetString331() & x,
            StringTable.GetString332() & x
    }
    End Function
    ''' <summary>
    ''' DeviceProcessorOID, DeviceEthOID and DeviceDiskOID return the same two prefixes suffixed
    ''' with x; only the index range chosen by the caller differs.
    ''' </summary>
    Public Function DeviceProcessorOID(x As Integer)
        Return New List(Of String) From {
            StringTable.GetString333() & x,
            StringTable.GetString334() & x
    }
    End Function
    Public Function DeviceEthOID(x As Integer)
        Return New List(Of String) From {
            StringTable.GetString333() & x,
            StringTable.GetString334() & x
    }
    End Function
    Public Function DeviceDiskOID(x As Integer)
        Return New List(Of String) From {
           StringTable.GetString333() & x,
            StringTable.GetString334() & x
    }
    End Function
    ''' <summary>
    ''' A single load OID suffixed with x; the caller tries both 768-based and 1-based indexes.
    ''' </summary>
    Public Function ProcessorLoadOID(x As Integer)
        Return New List(Of String) From {
            StringTable.GetString335() & x
    }
    End Function
    ''' <summary>
    ''' The same shape as ProcessorLoadOID with the GetString336 prefix.
    ''' </summary>
    Public Function ProcessorLoadHPOID(x As Integer)
        Return New List(Of String) From {
            StringTable.GetString336() & x
    }
    End Function
    ''' <summary>
    ''' Builds four disk OIDs suffixed with x, queried for indexes 1552–1616.
    ''' </summary>
    Public Function DiskOID(x As Integer)
        Return New List(Of String) From {
            StringTable.GetString337() & x,
            StringTable.GetString338() & x,
            StringTable.GetString339() & x,
            StringTable.GetString340() & x
    }
    End Function

End Module
