Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Partial Public Class Database
    Public Function UpdateDB(Version)

        ' Sixteen passes bound the whole run: nine steps plus seven retries. A step whose Try
        ' catches an exception leaves Version unchanged, so the next pass starts that step again
        ' from its first query, including queries that already succeeded before the failure. A
        ' Version that matches no Case runs nothing, and each pass only repeats the check at the
        ' bottom.
        For tries As Integer = 0 To 15
            ' Only one Case runs per pass, so steps never skip ahead even when several are
            ' pending; Version is untyped, so each Case is matched against whatever the caller
            ' passed in.
            Select Case Version
                
                ' Step 1342 runs five statements on SQL Server and two on the local database.
                Case 1342
                    ' On SQL Server a step runs without asking; on the local database each step
                    ' first needs a Yes from the user.
                    If Is_MSSQL Then
                        Try
                            Query(" ")
                            Query(" ")
                            Query(" ")
                            Query(" ")
                            Query(" ")
                            ' Reached only when every query above returned normally; any exception
                            ' jumps to the empty Catch and leaves Version as it was for the retry.
                            Version += 1
                        Catch ex As Exception
                            
                        End Try
                        
                    Else
                        ' The dialog blocks until answered; a No skips the queries entirely.
                        If MessageBox.Show(" ", " ", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            Try
                                Query(" ")
                                Query(" ")
                                Version += 1
                            Catch ex As Exception
                                
                            End Try
                        Else
                            MsgBox(" ")
                            ' Returning 0 ends the whole upgrade even if earlier passes in this
                            ' call already raised Version, so the caller sees 0 rather than the
                            ' version reached.
                            Return 0
                        End If
                    End If


                ' Step 1343 runs a single statement on each kind of database, with the same
                ' confirm-then-increment pattern.
                Case 1343
                    If Is_MSSQL Then
                        Try
                            Query(" ")

                            Version += 1
                        Catch ex As Exception

                        End Try
                    Else
                        If MessageBox.Show(" ", " ", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            Try
                                Query(" ")

                                Version += 1
                            Catch ex As Exception

                            End Try
                        Else
                            MsgBox(" ")
                            ' Same early exit as in the other steps: 0 is returned and no later
                            ' step runs.
                            Return 0
                        End If
                    End If

                ' Step 1344 runs four statements on SQL Server and two locally; Version moves on
                ' only if all of them succeed.
                Case 1344
                    If Is_MSSQL Then
                        Try
                            Query(" ")
                            Query(" ")
                            Query(" ")
                            Query(" ")
                            Version += 1
                        Catch ex As Exception

                        End Try
                    Else
                        If MessageBox.Show(" ", " ", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            Try
                                Query(" ")

                                Query(" ")
                                Version += 1
                            Catch ex As Exception

                            End Try
                        Else
                            MsgBox(" ")
                            Return 0
                        End If
                    End If
                ' Step 1345 runs two statements on each kind of database.
                Case 1345
                    If Is_MSSQL Then
                        Try
                            Query(" ")
                            Query(" ")
                            Version += 1
                        Catch ex As Exception

                        End Try
                    Else
                        If MessageBox.Show(" ", " ", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            Try
                                Query(" ")

                                Query(" ")
                                Version += 1
                            Catch ex As Exception

                            End Try
                        Else
                            MsgBox(" ")
                            Return 0
                        End If
                    End If
                ' Step 1346 rewrites stored secrets: each value is decrypted with AES_Decrypt_old
                ' and encrypted again with AES_Encrypt, both with pippa, then written back to its
                ' table.
                Case 1346

                    ' The named Windows service is stopped for both database kinds before any data
                    ' is touched; a failure to stop, for example when the service is not installed
                    ' or not running, is caught and ignored so the step carries on.
                    Dim service As New ServiceProcess.ServiceController(" ")
                    Try
                        service.Stop()
                    Catch ex As Exception

                    End Try

                    ' Stop only sends the request and does not wait for the Stopped state, so this
                    ' fixed five-second pause is the only wait before the tables are rewritten.
                    Threading.Thread.Sleep(5000)
                    If Is_MSSQL Then
                        Try
                            ' sti sudi si sve sifre
                            Dim query2 As String = ""
                            ' These preparatory statements run in their own Try, so a failure here
                            ' does not prevent the re-encryption passes that follow.
                            Try

                                If Not Is_MSSQL Then
                                    Query(" ")
                                    Query(" ")
                                Else
                                    Query(" ")
                                    Query(" ")
                                End If


                                ' One more second of pause after the preparatory statements,
                                ' before any rows are read.
                                Threading.Thread.Sleep(1000)
                            Catch ex As Exception

                            End Try

                            ' The enc_ variables are reused for every row: they first hold the
                            ' plaintext from AES_Decrypt_old and then the new ciphertext from
                            ' AES_Encrypt.
                            Try
                                query2 = " "
                                Dim enc_Password As String = " "
                                Dim enc_Username As String = " "
                                Dim enc_Secret As String = " "
                                Dim enc_Name As String = " "
                                Dim enc_Address As String = " "
                                Dim enc_Phone As String = " "
                                Dim enc_Email_Contact As String = " "
                                Dim enc_Email_Primary As String = " "
                                Dim enc_Email_Secondary As String = " "
                                Dim enc_GSM As String = " "
                                Dim date_modified As String = " "
                                Dim updateQuery As String = ""

                                ' c counts the rows added to updateQuery since the last flush;
                                ' both are shared by the two reader loops below.
                                Dim c As Integer = 0
                                ' First pass over the rows: every column, the modification date
                                ' included, is decrypted with the old routine and encrypted again
                                ' before being added to the batch.
                                Using reader7 As Data.Common.DbDataReader = QueryReaderStart(query2, Nothing)
                                    Try
                                        While reader7.Read()
                                            ' A failing row (a null column, a value that does not decrypt, a refused batch write) is skipped
                                            ' alone; the loop goes on and the final flush below still runs.
                                            Try

                                                enc_Password = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                enc_Username = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                enc_Secret = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                enc_Name = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                enc_Address = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                enc_Phone = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                enc_Email_Contact = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                enc_Email_Primary = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                enc_Email_Secondary = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                enc_GSM = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                date_modified = AES.AES_Decrypt_old(reader7(" "), pippa)

                                                enc_Password = AES.AES_Encrypt(enc_Password, pippa)
                                                enc_Username = AES.AES_Encrypt(enc_Username, pippa)
                                                enc_Secret = AES.AES_Encrypt(enc_Secret, pippa)
                                                enc_Name = AES.AES_Encrypt(enc_Name, pippa)
                                                enc_Address = AES.AES_Encrypt(enc_Address, pippa)
                                                enc_Phone = AES.AES_Encrypt(enc_Phone, pippa)
                                                enc_Email_Contact = AES.AES_Encrypt(enc_Email_Contact, pippa)
                                                enc_Email_Primary = AES.AES_Encrypt(enc_Email_Primary, pippa)
                                                enc_Email_Secondary = AES.AES_Encrypt(enc_Email_Secondary, pippa)
                                                enc_GSM = AES.AES_Encrypt(enc_GSM, pippa)
                                                date_modified = AES.AES_Encrypt(date_modified, pippa)

                                                ' A row whose re-encrypted password comes out empty is
                                                ' not added to updateQuery and so is never written by
                                                ' FastUpdate.
                                                If enc_Password.Length > 0 Then
                                                    c += 1
                                                    ' Each kept row appends one statement fragment that
                                                    ' carries all eleven new values; nothing is sent
                                                    ' until the batch is flushed.
                                                    updateQuery += " " + enc_Username + " " + enc_Password + " " + enc_Secret + " " + enc_Name + " " + enc_Address + " " + enc_Email_Contact + " " + enc_Phone + " " + enc_Email_Primary + " " + enc_Email_Secondary + " " + enc_GSM + " " + CStr(date_modified) + " "


                                                    ' Flushing every 500 rows bounds the size of each
                                                    ' FastUpdate call. With 1,234 kept rows the flushes
                                                    ' carry 500 and 500 rows, and the final call after
                                                    ' the loop carries the last 234.
                                                    If c = 500 Then
                                                        FastUpdate(updateQuery)
                                                        ' After a flush the batch restarts from a single
                                                        ' space and the counter goes back to zero.
                                                        updateQuery = " "
                                                        c = 0
                                                    End If
                                                End If
                                            Catch ex As Exception

                                            End Try
                                        End While
                                    
                                        ' Sends whatever is left after the last full batch, even
                                        ' when no row was kept; the reset leaves c at zero for the
                                        ' second pass.
                                        FastUpdate(updateQuery)
                                        updateQuery = " "
                                        c = 0
                                     
                                    Catch ex As Exception

                                    End Try
                                End Using
                                ' Second pass: the columns are copied as stored, without
                                ' decrypting or re-encrypting, and only the secondary e-mail goes
                                ' through Escape before being added to the batch.
                                query2 = " "
                                Using reader6 As Data.Common.DbDataReader = QueryReaderStart(query2, Nothing)
                                    Try
                                        While reader6.Read()
                                            ' A failing row (a null column, a refused batch write) is skipped
                                            ' alone; the loop goes on and the final flush below still runs.
                                            Try

                                                enc_Password = reader6(" ")
                                                enc_Username = reader6(" ")
                                                enc_Secret = reader6(" ")
                                                enc_Name = reader6(" ")
                                                enc_Address = reader6(" ")
                                                enc_Phone = reader6(" ")
                                                enc_Email_Contact = reader6(" ")
                                                enc_Email_Primary = reader6(" ")
                                                enc_Email_Secondary = Escape(reader6(" "))
                                                enc_GSM = reader6(" ")
                                                date_modified = reader6(" ")

                                                ' Same rule as the first pass: an empty password skips
                                                ' the row, and the batch is flushed every 500 rows.
                                                If enc_Password.Length > 0 Then
                                                    c += 1
                                                    updateQuery += " " + enc_Username + " " + enc_Password + " " + enc_Secret + " " + enc_Name + " " + enc_Address + " " + enc_Email_Contact + " " + enc_Phone + " " + enc_Email_Primary + " " + enc_Email_Secondary + " " + enc_GSM + " " + CStr(date_modified) + " "


                                                    If c = 500 Then
                                                        FastUpdate(updateQuery)
                                                        updateQuery = " "
                                                        c = 0
                                                    End If
                                                End If
                                            Catch ex As Exception

                                            End Try
                                        End While
                                  
                                        ' Final flush for the second pass, sending the rows left
                                        ' after the last full batch.
                                        FastUpdate(updateQuery)
                                        updateQuery = " "
                                        c = 0
                                       
                                    Catch ex As Exception

                                    End Try
                                End Using

                            Catch ex As Exception

                            End Try

                            ' Passwords
                            query2 = " "
                            ' Runs even when either pass failed, because the errors of both passes
                            ' are caught inside them.
                            Query(query2)


                            ' OPEN API Default
                            query2 = " "
                            Dim res As String = Nothing
                            ' Only the last row read is kept in res; with no rows res stays
                            ' Nothing and is still passed to AES_Decrypt_old below.
                            Using reader6 As Data.Common.DbDataReader = QueryReaderStart(query2, Nothing)
                                While reader6.Read()
                                    Try
                                        ' A failed read of a row is swallowed, and res keeps the
                                        ' value from the previous row.
                                        res = reader6(" ")
                                    Catch ex As Exception

                                    End Try

                                End While
                            End Using
                            ' The default API value is decrypted and re-encrypted with pippa, and
                            ' the new ciphertext is concatenated into the update statement.
                            Dim secvalue As String = AES.AES_Decrypt_old(res, pippa)
                            Dim secvaluee As String = AES.AES_Encrypt(secvalue, pippa)

                            Query(" " + secvaluee + " ")

                            ' OPEN API USERID
                            res = Nothing
                            query2 = " "
                            Using reader6 As Data.Common.DbDataReader = QueryReaderStart(query2, Nothing)
                                While reader6.Read()
                                    Try
                                        res = reader6(" ")
                                    Catch ex As Exception

                                    End Try

                                End While
                            End Using
                            ' The next two lookups sit inside this check, so they run only when
                            ' the USERID lookup returned a value. An empty value skips its own
                            ' rewrite but not those two lookups.
                            If res IsNot Nothing Then
                                If res.Length > 0 Then
                                    Dim secvalue2 As String = AES.AES_Decrypt_old(res, pippa)
                                    Dim secvaluee2 As String = AES.AES_Encrypt(secvalue2, pippa)

                                    Query(" " + secvaluee2 + " ")
                                End If
                                ' res is cleared before each lookup so that a value from the
                                ' previous lookup is never rewritten into the wrong place.
                                res = Nothing
                                query2 = " "
                                Using reader6 As Data.Common.DbDataReader = QueryReaderStart(query2, Nothing)
                                    While reader6.Read()
                                        Try
                                            res = reader6(" ")
                                        Catch ex As Exception

                                        End Try

                                    End While
                                End Using

                                ' Same pattern as the USERID value: rewritten only when a
                                ' non-empty value was read.
                                If res IsNot Nothing Then
                                    If res.Length > 0 Then
                                        Dim secvalue2 As String = AES.AES_Decrypt_old(res, pippa)
                                        Dim secvaluee2 As String = AES.AES_Encrypt(secvalue2, pippa)

                                        Query(" " + secvaluee2 + " ")
                                    End If
                                End If

                                ' Third lookup in the nested group, handled the same way as the
                                ' two before it.
                                res = Nothing
                                query2 = " "
                                Using reader6 As Data.Common.DbDataReader = QueryReaderStart(query2, Nothing)
                                    While reader6.Read()
                                        Try
                                            res = reader6(" ")
                                        Catch ex As Exception

                                        End Try

                                    End While
                                End Using

                                If res IsNot Nothing Then
                                    If res.Length > 0 Then
                                        Dim secvalue2 As String = AES.AES_Decrypt_old(res, pippa)
                                        Dim secvaluee2 As String = AES.AES_Encrypt(secvalue2, pippa)

                                        Query(" " + secvaluee2 + " ")
                                    End If
                                End If

                            End If

                            ' res2 and secvalue3 are declared once, outside the loop, and reset on
                            ' each pass, so an i whose query returns no row is skipped instead of
                            ' taking the values read for an earlier i.
                            Dim res2 As String = " "
                            Dim secvalue3 As String = " "
                            ' Numbered entries 1 to 50 are handled one at a time, each through its
                            ' own query built from i.
                            For i As Integer = 1 To 50 Step 1
                                ' res starts every pass as a single space, which passes the length
                                ' check below; whether anything is rewritten then depends on res2
                                ' and secvalue3.
                                res = " "
                                res2 = " "
                                secvalue3 = " "
                                query2 = " " + i.ToString + " "

                                Using reader6 As Data.Common.DbDataReader = QueryReaderStart(query2, Nothing)
                                    While reader6.Read()
                                        Try
                                            ' Assigning a DBNull to a String throws; the row's
                                            ' Catch swallows the error, and the fields assigned
                                            ' before the failing one keep their new values.
                                            res = reader6(" ")
                                            secvalue3 = reader6(" ")
                                            res2 = reader6(" ")
                                        Catch ex As Exception

                                        End Try

                                    End While
                                End Using

                                If res IsNot Nothing Then
                                    If res.Length <> 0 Then

                                        ' The entry is rewritten only when res2 differs from a
                                        ' single space and secvalue3 is non-empty; And evaluates
                                        ' both sides.
                                        If res2 <> " " And secvalue3.Length > 0 Then


                                            secvalue = AES.AES_Decrypt_old(res, pippa)
                                            secvaluee = AES.AES_Encrypt(secvalue, pippa)

                                            ' The entry's first value and its second value, taken
                                            ' from secvalue3, are written back in separate
                                            ' statements keyed by i.
                                            Query(" " + secvaluee + " " + i.ToString + " ")


                                            Dim secvalueuser As String = AES.AES_Decrypt_old(secvalue3, pippa)
                                            Dim secvaluee2 As String = AES.AES_Encrypt(secvalueuser, pippa)

                                            Query(" " + secvaluee2 + " " + i.ToString + " ")

                                        End If
                                    End If
                                End If
                            Next

                            ' Last statement of the SQL Server step, run after all the numbered
                            ' entries.
                            Query(" ")

                            ' The restart and the increment are reached only if nothing above
                            ' escaped its inner Catch. An exception anywhere in the outer Try
                            ' skips both, so the whole step, service stop included, repeats on the
                            ' next pass.
                            Application.Restart()
                            Version += 1
                        Catch ex As Exception

                        End Try

                    Else
                        ' After a Yes, the local path does the same re-encryption, with these
                        ' differences: no modification date, batches of 250, lookups that are not
                        ' nested, no copying pass and no restart.
                        If MessageBox.Show(" ", " ", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            Try
                                ' sti sudi si sve sifre
                                Dim query2 As String = ""
                                Dim res As String = Nothing
                                Try
                                    If Not Is_MSSQL Then
                                        Query(" ")
                                        Query(" ")
                                    Else
                                        Query(" ")
                                        Query(" ")
                                    End If


                                Catch ex As Exception

                                End Try
                                Try
                                    query2 = " "

                                    Dim enc_Password As String = " "
                                    Dim enc_Username As String = " "
                                    Dim enc_Secret As String = " "
                                    Dim enc_Name As String = " "
                                    Dim enc_Address As String = " "
                                    Dim enc_Phone As String = " "
                                    Dim enc_Email_Contact As String = " "
                                    Dim enc_Email_Primary As String = " "
                                    Dim enc_Email_Secondary As String = " "
                                    Dim enc_GSM As String = " "
                                    Dim updateQuery As String = ""

                                    Dim c As Integer = 0
                                    ' A single pass over the rows re-encrypts ten columns each;
                                    ' unlike the SQL Server path, no second pass copies columns as
                                    ' stored.
                                    Using reader7 As Data.Common.DbDataReader = QueryReaderStart(query2, Nothing)
                                        Try
                                            While reader7.Read()
                                                ' A failing row (a null column, a value that does not decrypt, a refused batch write) is skipped
                                                ' alone; the loop goes on and the final flush below still runs.
                                                Try

                                                    enc_Password = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                    enc_Username = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                    enc_Secret = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                    enc_Name = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                    enc_Address = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                    enc_Phone = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                    enc_Email_Contact = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                    enc_Email_Primary = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                    enc_Email_Secondary = AES.AES_Decrypt_old(reader7(" "), pippa)
                                                    enc_GSM = AES.AES_Decrypt_old(reader7(" "), pippa)

                                                    enc_Password = AES.AES_Encrypt(enc_Password, pippa)
                                                    enc_Username = AES.AES_Encrypt(enc_Username, pippa)
                                                    enc_Secret = AES.AES_Encrypt(enc_Secret, pippa)
                                                    enc_Name = AES.AES_Encrypt(enc_Name, pippa)
                                                    enc_Address = AES.AES_Encrypt(enc_Address, pippa)
                                                    enc_Phone = AES.AES_Encrypt(enc_Phone, pippa)
                                                    enc_Email_Contact = AES.AES_Encrypt(enc_Email_Contact, pippa)
                                                    enc_Email_Primary = AES.AES_Encrypt(enc_Email_Primary, pippa)
                                                    enc_Email_Secondary = AES.AES_Encrypt(enc_Email_Secondary, pippa)
                                                    enc_GSM = AES.AES_Encrypt(enc_GSM, pippa)


                                                    ' Rows with an empty re-encrypted password are
                                                    ' skipped. With 600 kept rows, FastUpdate is called
                                                    ' with 250 and 250 rows, and the final call after
                                                    ' the loop sends the last 100.
                                                    If enc_Password.Length > 0 Then
                                                        c += 1
                                                        updateQuery += " " + enc_Username + " " + enc_Password + " " + enc_Secret + " " + enc_Name + " " + enc_Address + " " + enc_Email_Contact + " " + enc_Phone + " " + enc_Email_Primary + " " + enc_Email_Secondary + " " + enc_GSM + " "


                                                        If c = 250 Then
                                                            FastUpdate(updateQuery)
                                                            updateQuery = " "
                                                            c = 0
                                                        End If
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                            End While
                                       
                                            ' Final flush of the rows left after the last full
                                            ' batch of 250.
                                            FastUpdate(updateQuery)
                                            updateQuery = " "
                                            c = 0
                                         
                                        Catch ex As Exception

                                        End Try
                                    End Using
                                Catch ex As Exception

                                End Try

                                ' OPEN API Default
                                query2 = " "
                                res = Nothing
                                ' The reader is typed as SQLiteDataReader, so the value from
                                ' QueryReaderStart is converted at runtime; this path relies on
                                ' the local database returning a SQLite reader.
                                Using reader6 As SQLiteDataReader = QueryReaderStart(query2, Nothing)
                                    ' Here the Try wraps the whole loop, so a failing row ends
                                    ' this lookup instead of skipping only that row.
                                    Try
                                        While reader6.Read()
                                            res = reader6(" ")
                                        End While
                                    Catch ex As Exception

                                    End Try
                                End Using
                                ' res is Nothing when no row was read, and it is passed to
                                ' AES_Decrypt_old anyway, as on the SQL Server side.
                                Dim secvalue As String = AES.AES_Decrypt_old(res, pippa)
                                Dim secvaluee As String = AES.AES_Encrypt(secvalue, pippa)

                                Query(" " + secvaluee + " ")

                                ' OPEN API USERID
                                res = Nothing
                                query2 = " "
                                Using reader6 As SQLiteDataReader = QueryReaderStart(query2, Nothing)
                                    Try
                                        While reader6.Read()
                                            res = reader6(" ")
                                        End While
                                    Catch ex As Exception

                                    End Try
                                End Using
                                ' Only Nothing is checked here, so an empty string still goes
                                ' through decryption; the SQL Server path also checks the length.
                                If res IsNot Nothing Then

                                    secvalue = AES.AES_Decrypt_old(res, pippa)
                                    secvaluee = AES.AES_Encrypt(secvalue, pippa)

                                    Query(" " + secvaluee + " ")
                                End If


                                ' This lookup runs whatever the previous lookup found, unlike the
                                ' nested lookups on the SQL Server path.
                                res = Nothing
                                query2 = " "
                                Using reader6 As SQLiteDataReader = QueryReaderStart(query2, Nothing)
                                    Try
                                        While reader6.Read()
                                            res = reader6(" ")
                                        End While
                                    Catch ex As Exception

                                    End Try
                                End Using
                                If res IsNot Nothing Then

                                    secvalue = AES.AES_Decrypt_old(res, pippa)
                                    secvaluee = AES.AES_Encrypt(secvalue, pippa)

                                    Query(" " + secvaluee + " ")
                                End If
                                ' Last of the single-value lookups; like the others, it is
                                ' rewritten only when a value was read.
                                res = Nothing
                                query2 = " "
                                Using reader6 As SQLiteDataReader = QueryReaderStart(query2, Nothing)
                                    Try
                                        While reader6.Read()
                                            res = reader6(" ")
                                        End While
                                    Catch ex As Exception

                                    End Try
                                End Using

                                If res IsNot Nothing Then

                                    secvalue = AES.AES_Decrypt_old(res, pippa)
                                    secvaluee = AES.AES_Encrypt(secvalue, pippa)

                                    Query(" " + secvaluee + " ")
                                End If

                                Dim res2 As String = " "
                                Dim secvalue3 As String = " "


                                ' The local loop starts at 0, so it covers 51 numbered entries, 0
                                ' to 50, where the SQL Server loop covers 1 to 50.
                                For i As Integer = 0 To 50 Step 1
                                    res = " "
                                    res2 = " "
                                    secvalue3 = " "
                                    query2 = " " + i.ToString + " "

                                    Using reader6 As Data.Common.DbDataReader = QueryReaderStart(query2, Nothing)
                                        While reader6.Read()
                                            Try
                                                res = reader6(" ")
                                                ' ToString turns a DBNull into an empty string, so a
                                                ' missing second value leaves secvalue3 empty and
                                                ' the check below skips the entry.
                                                secvalue3 = reader6(" ").ToString
                                                res2 = reader6(" ").ToString
                                            Catch ex As Exception

                                            End Try

                                        End While
                                    End Using

                                    If res IsNot Nothing Then
                                        If res.Length <> 0 Then

                                            If res2 <> " " And secvalue3.Length > 0 Then
                                                Dim secvalue__ As String = AES.AES_Decrypt_old(res, pippa)
                                                Dim secvaluee__ As String = AES.AES_Encrypt(secvalue__, pippa)

                                                ' Each value is decrypted and re-encrypted on its
                                                ' own and written in a separate statement keyed by
                                                ' i.
                                                Query(" " + secvaluee__ + " " + i.ToString + " ")


                                                secvalue__ = AES.AES_Decrypt_old(secvalue3, pippa)
                                                secvaluee__ = AES.AES_Encrypt(secvalue__, pippa)

                                                Query(" " + secvaluee__ + " " + i.ToString + " ")

                                            End If
                                        End If
                                    End If
                                Next

                                ' Last statement of the local step; Version then moves on without
                                ' restarting the application.
                                Query(" ")
                                
                                Version += 1
                            Catch ex As Exception

                            End Try
                        Else
                            MsgBox(" ")
                            Return 0
                        End If
                    End If
                ' Step 1347 runs a single statement on each kind of database.
                Case 1347
                    If Is_MSSQL Then
                        Try
                            Query(" ")
                            Version += 1
                        Catch ex As Exception

                        End Try
                        
                    Else
                        If MessageBox.Show(" ", " ", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            Try
                                Query(" ")
                                Version += 1
                            Catch ex As Exception

                            End Try
                        Else
                            MsgBox(" ")
                            Return 0
                        End If
                    End If

                ' Step 1348 runs two statements on each kind of database.
                Case 1348
                    If Is_MSSQL Then
                        Try
                            Query(" ")
                            Query(" ")
                            Version += 1
                        Catch ex As Exception

                        End Try

                    Else
                        If MessageBox.Show(" ", " ", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            Try
                                Query(" ")
                                Query(" ")
                                Version += 1
                            Catch ex As Exception

                            End Try

                        Else
                            MsgBox(" ")
                            Return 0
                        End If
                    End If
                ' Step 1349 runs four statements on SQL Server and two locally.
                Case 1349
                    If Is_MSSQL Then
                        Try
                            Query(" ")
                            Query(" ")
                            Query(" ")
                            Query(" ")
                            Version += 1
                        Catch ex As Exception

                        End Try

                    Else
                        If MessageBox.Show(" ", " ", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            Try
                                Query(" ")
                                Query(" ")
                                Version += 1
                            Catch ex As Exception

                            End Try

                        Else
                            MsgBox(" ")
                            Return 0
                        End If
                    End If
                ' Step 1350 is the last step here; after it Version is 1351, and any higher value
                ' matches no Case.
                Case 1350
                    If Is_MSSQL Then
                        Try
                            Query(" ")
                            Query(" ")
                            Version += 1
                        Catch ex As Exception

                        End Try

                    Else
                        If MessageBox.Show(" ", " ", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            Try
                                Query(" ")
                                Query(" ")
                                Version += 1
                            Catch ex As Exception

                            End Try

                        Else
                            MsgBox(" ")
                            Return 0
                        End If
                    End If
            End Select

            If Me.GetType.Assembly.GetName.Version.ToString.Replace(".", "") = Version Then
                Return Version
            End If
        Next
        ' Reached after sixteen passes without a match, for example when a step keeps failing or
        ' the assembly version lies beyond the last step; the caller gets the version actually
        ' reached.
        Return Version
    End Function

End Class
