' Reads notes, events and targets from the database and records events. The SQL text is built from
' ur.ux members plus caller-supplied filter, grouping and limit fragments, and each reader row is
' mapped into ITAssetTool.DataType objects or strings. GetEvento and GetEventoUnencrypted share
' the same limit assembly: on MSSQL the limit goes into a TOP string placed inside a wrapper, and
' on other backends LIMITstr is appended at the end. GetEvento decrypts fields with
' AES.AES_Decrypt for some rows. Read errors show a MsgBox, or are skipped per row in the event
' readers.
Imports System.Data.Common
Imports CommonLibrary.ITAssetTool

Partial Public Class Database

    ''' <summary>
    ''' Builds the note query from ur.ux text, an optional filter passed through
    ''' ManagementDate.ParseSQLString and an optional grouping. Each row is mapped to a Note, and
    ''' the results come back as a typed array.
    ''' </summary>
    Public Function GetNote(Optional ByVal where As Object = Nothing, Optional ByVal GroupBY As Object = Nothing) As ITAssetTool.DataType.Note()
        Dim sqlQuery As String = ur.ux.lf
        ' where is an Object compared late-bound, so an empty string equals Nothing and is
        ' skipped. AndAlso keeps the CallByName chain, which reads two properties in turn and
        ' needs a result above 0, from running on Nothing.
        If where <> Nothing AndAlso CallByName(CallByName(where, ur.ux.En, CallType.Get), ur.ux.EO, CallType.Get) > 0 Then
            sqlQuery += ur.ux.Df() + ManagementDate.ParseSQLString(where, ur.ux.lG_1, False)
        End If
        If GroupBY <> Nothing AndAlso CallByName(CallByName(GroupBY, ur.ux.En, CallType.Get), ur.ux.EO, CallType.Get) > 0 Then
            sqlQuery = sqlQuery + ur.ux.lg & GroupBY
        End If
        ' This trailing fragment is appended whether or not a filter or grouping was added.
        sqlQuery += ur.ux.lH
        Dim lista As New ArrayList()
        Dim noteItem As ITAssetTool.DataType.Note
        Using MysqlReader As DbDataReader = QueryReaderStart(sqlQuery, Nothing)
            Try
                While MysqlReader.Read
                    ' Two columns go through ToString, so a DBNull there becomes an empty string;
                    ' the rest reach the Note constructor untyped.
                    noteItem = New ITAssetTool.DataType.Note(MysqlReader(ur.ux.ek), MysqlReader(ur.ux.lh_2), MysqlReader(ur.ux.er), MysqlReader(ur.ux.r), MysqlReader(ur.ux.lI).ToString(), MysqlReader(ur.ux.li_2).ToString(), MysqlReader(ur.ux.EI))
                    lista.Add(noteItem)
                End While
            Catch ex As Exception
                ' A read error shows a message box and returns the notes built before it.
                MsgBox(ur.ux.lJ)
            End Try
        End Using
        Return lista.ToArray(GetType(ITAssetTool.DataType.Note))
    End Function
    ''' <summary>
    ''' Binds eleven named parameters from pcName and the event, runs ur.ux.ll_2 through Query and
    ''' logs a debug line. Returns False only when Query returns Nothing.
    ''' </summary>
    Public Function AddEvento(ByVal pcName As String, ByVal evento As CommonLibrary.ITAssetTool.DataType.Evento) As Boolean
        Dim Parameters As New List(Of DbParameter)
        ' DateTime.Parse uses the current culture and throws on text it cannot read, and
        ' pcName.ToString throws on Nothing. Either failure happens before any query runs.
        AddParameters(Parameters, New Dictionary(Of String, Object) From {
            {ur.ux.fL, pcName.ToString()},
            {ur.ux.lj_2, evento.IdEvent},
            {ur.ux.GY, evento.Type},
            {ur.ux.hi, evento.Description},
            {ur.ux.fl_2, evento.UserName},
            {ur.ux.kf_3, evento.Domain},
            {ur.ux.lK, evento.AuthProcess},
            {ur.ux.lk_2, evento.Source},
            {ur.ux.LS, evento.Message},
            {ur.ux.fm, evento.Datepc},
            {ur.ux.lL, DateTime.Parse(evento.DateT)}
        })
        Dim queryres As Object = Query(ur.ux.ll_2, Parameters.ToArray())
        ' The log line is written before the result is checked, so it appears even when Query
        ' returns Nothing. The description goes through Escape first.
        Logger.Log(Logger.ErrorLevel.LOG_DEBUG, String.Format(ur.ux.kX_3, DateTime.Now(), ur.ux.lM + pcName + ur.ux.DB() + Escape(evento.Description)), 0)
        If (queryres Is Nothing) Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Assembles an optionally filtered, grouped and limited event query and wraps it. Each row
    ''' becomes an Evento, and rows whose EI column text ends with ur.ux.lS_2 are decrypted field by
    ''' field.
    ''' </summary>
    Public Function GetEvento(Optional ByVal where As Object = Nothing, Optional ByVal GroupBY As Object = Nothing, Optional ByVal LIMIT As Object = 0, Optional ByVal Start As Object = 0, Optional ByVal finish As Object = 100) As CommonLibrary.ITAssetTool.DataType.Evento()
        Dim lista As New ArrayList()
        Dim eventoItem As CommonLibrary.ITAssetTool.DataType.Evento
        Dim TOP As String = ur.ux.A
        Dim LIMITstr As String = ur.ux.A
        Dim sqlQuery As String = ur.ux.lm_2
        ' With LIMIT above 0, MSSQL gets a TOP string that is later placed in the wrapper, while
        ' other backends get LIMITstr for the end of the query. When LIMIT is 0, both stay at
        ' ur.ux.A.
        If LIMIT > 0 Then
            If Is_MSSQL() Then TOP = ur.ux.jQ & LIMIT & ur.ux.gb
            If Not Is_MSSQL() Then LIMITstr = ur.ux.IW & LIMIT & ur.ux.gb
        End If
        ' A where equal to ur.ux.lN is appended as it is, and any other non-empty where is
        ' preceded by ur.ux.Df(). And evaluates both sides, so the CallByName chain runs in both
        ' tests.
        If where <> Nothing Then
            If CallByName(CallByName(where, ur.ux.En, CallType.Get), ur.ux.EO, CallType.Get) > 0 And where <> ur.ux.lN Then
                sqlQuery = sqlQuery + ur.ux.Df() & where
            End If
            If CallByName(CallByName(where, ur.ux.En, CallType.Get), ur.ux.EO, CallType.Get) > 0 And where = ur.ux.lN Then
                sqlQuery = sqlQuery & where
            End If
        End If
        If GroupBY <> Nothing AndAlso CallByName(CallByName(GroupBY, ur.ux.En, CallType.Get), ur.ux.EO, CallType.Get) > 0 Then
            sqlQuery = sqlQuery + ur.ux.lg & GroupBY
        End If
        ' On non-MSSQL backends, LIMITstr follows ln_2 when GroupBY is set and lO otherwise. On
        ' MSSQL, a paging fragment with Start is added only when Start is not 0 and finish is not
        ' 100, and finish itself never enters the text.
        If LIMIT > 0 Then
            If Not Is_MSSQL() Then
                LIMITstr = ur.ux.IW & LIMIT & ur.ux.gb
                If GroupBY <> Nothing Then
                    sqlQuery = sqlQuery + ur.ux.ln_2 & LIMITstr
                Else
                    sqlQuery = sqlQuery + ur.ux.lO + LIMITstr
                End If
            ElseIf Start <> 0 And finish <> 100 Then
                sqlQuery = sqlQuery + ur.ux.lo_2 & Start & ur.ux.lP
            End If
        End If

        Dim q As String = ur.ux.A
        ' When the assembled query equals ur.ux.jL + TOP + ur.ux.lp_2, a shorter fixed text is
        ' run. Otherwise sqlQuery is wrapped between ur.ux.lq_2 + TOP + ur.ux.lR and ur.ux.lr_2.
        If sqlQuery = ur.ux.jL + TOP + ur.ux.lp_2 Then
            q = ur.ux.jL + TOP + ur.ux.lQ
        Else
            q = ur.ux.lq_2 + TOP + ur.ux.lR + sqlQuery + ur.ux.lr_2
        End If
        Using MysqlReader As DbDataReader = QueryReaderStart(q, Nothing)
            Try
                While MysqlReader.Read
                    ' t is read outside the inner Try, so a failure here reaches the outer Catch
                    ' and ends reading for all remaining rows.
                    Dim t As Integer = MysqlReader.Item(ur.ux.Je)
                    Dim pcname As String = ur.ux.A
                    Dim idep As String = ur.ux.A
                    Dim eventoid As String = ur.ux.A
                    Dim tipo As String = ur.ux.A
                    Dim descrizione As String = ur.ux.A
                    Dim utente As String = ur.ux.A
                    Dim dominio As String = ur.ux.A
                    Dim processo As String = ur.ux.A
                    Dim fonte As String = ur.ux.A
                    Dim messaggio As String = ur.ux.A
                    Dim datapc As String = ur.ux.A
                    Try
                        ' These rows have ten fields decrypted, with pippa as the second argument,
                        ' and fonte read as plain text. Other rows fill only pcname, eventoid,
                        ' datapc and messaggio, and leave the rest at ur.ux.A.
                        If MysqlReader(ur.ux.EI).ToString().EndsWith(ur.ux.lS_2) Then
                            pcname = AES.AES_Decrypt(MysqlReader(ur.ux.ls_3), pippa)
                            idep = AES.AES_Decrypt(MysqlReader(ur.ux.lT), pippa)
                            eventoid = AES.AES_Decrypt(MysqlReader(ur.ux.er), pippa)
                            tipo = AES.AES_Decrypt(MysqlReader(ur.ux.aQ), pippa)
                            descrizione = AES.AES_Decrypt(MysqlReader(ur.ux.Ed_2), pippa)
                            utente = AES.AES_Decrypt(MysqlReader(ur.ux.Ct), pippa)
                            dominio = AES.AES_Decrypt(MysqlReader.Item(ur.ux.lt_2).ToString(), pippa)
                            processo = AES.AES_Decrypt(MysqlReader(ur.ux.iw_2), pippa)
                            datapc = AES.AES_Decrypt(MysqlReader(ur.ux.EI), pippa)
                            messaggio = AES.AES_Decrypt(MysqlReader(ur.ux.r), pippa)
                            fonte = MysqlReader.Item(ur.ux.lU).ToString()

                        Else
                            pcname = MysqlReader(ur.ux.ED)
                            eventoid = MysqlReader(ur.ux.er)
                            ' Int truncates the numeric value before it is stored as text, so 12.7
                            ' becomes 12; a non-numeric value throws and the row is skipped.
                            datapc = Int(MysqlReader(ur.ux.EI))
                            messaggio = MysqlReader(ur.ux.r)
                        End If
                        eventoItem = New CommonLibrary.ITAssetTool.DataType.Evento(pcname.ToString().ToUpper, idep, eventoid, tipo, descrizione, utente, dominio, processo, messaggio, datapc, fonte, t)
                        lista.Add(eventoItem)

                    Catch ex As Exception
                        ' A row that fails to read, convert or decrypt is dropped, and the loop
                        ' continues with the next row.
                        Console.WriteLine(ur.ux.A)
                    End Try
                End While

            Catch ex As Exception
                ' An error outside a single row shows a message box and returns the events built
                ' so far.
                MsgBox(ur.ux.lu_2)
            End Try
        End Using
        Return lista.ToArray(GetType(CommonLibrary.ITAssetTool.DataType.Evento))
    End Function

    ''' <summary>
    ''' Uses the same query assembly and paging as GetEvento, but reads every field as plain text,
    ''' supplies a default filter and wraps with ur.ux.lw_2. It passes a DateTime from column
    ''' ur.ux.lU where GetEvento passes fonte.
    ''' </summary>
    Public Function GetEventoUnencrypted(Optional ByVal where As Object = Nothing, Optional ByVal GroupBY As Object = Nothing, Optional ByVal LIMIT As Object = 0, Optional ByVal Start As Object = 0, Optional ByVal finish As Object = 100) As CommonLibrary.ITAssetTool.DataType.Evento()
        Dim lista As New ArrayList()
        Dim eventoItem As CommonLibrary.ITAssetTool.DataType.Evento
        Dim TOP As String = ur.ux.A
        Dim LIMITstr As String = ur.ux.A
        Dim sqlQuery As String = ur.ux.lV
        If LIMIT > 0 Then
            If Is_MSSQL() Then TOP = ur.ux.jQ & LIMIT & ur.ux.gb
            If Not Is_MSSQL() Then LIMITstr = ur.ux.IW & LIMIT & ur.ux.gb
        End If
        ' Nothing or ur.ux.A is replaced by ur.ux.lv_2, so a call without a filter still gets that
        ' filter.
        If where Is Nothing Or where = ur.ux.A Then
            where = ur.ux.lv_2
        End If
        If where <> Nothing Then
            ' When the lower-cased filter lacks ur.ux.lW, it is passed through
            ' ManagementDate.ParseSQLString with True; when it contains it, the filter is appended
            ' unchanged. In both branches ur.ux.lN goes in without the ur.ux.Df() prefix.
            If Not where.ToString().ToLower().Contains(ur.ux.lW) Then
                If CallByName(CallByName(where, ur.ux.En, CallType.Get), ur.ux.EO, CallType.Get) > 0 And where <> ur.ux.lN Then
                    sqlQuery += ur.ux.Df() + ManagementDate.ParseSQLString(where, Nothing, True)
                End If
                If CallByName(CallByName(where, ur.ux.En, CallType.Get), ur.ux.EO, CallType.Get) > 0 And where = ur.ux.lN Then
                    sqlQuery += ManagementDate.ParseSQLString(where, Nothing, True)
                End If
            Else
                If CallByName(CallByName(where, ur.ux.En, CallType.Get), ur.ux.EO, CallType.Get) > 0 And where <> ur.ux.lN Then
                    sqlQuery = sqlQuery + ur.ux.Df() & where
                End If
                If CallByName(CallByName(where, ur.ux.En, CallType.Get), ur.ux.EO, CallType.Get) > 0 And where = ur.ux.lN Then
                    sqlQuery = sqlQuery & where
                End If
            End If
        End If
        ' Unlike GetEvento, GroupBY is checked with IsNot Nothing and a single CallByName property
        ' read.
        If GroupBY IsNot Nothing AndAlso CallByName(GroupBY, ur.ux.EO, CallType.Get) > 0 Then
            sqlQuery = sqlQuery + ur.ux.lg & GroupBY
        End If
        If LIMIT > 0 Then
            If Not Is_MSSQL() Then
                LIMITstr = ur.ux.IW & LIMIT & ur.ux.gb
                If GroupBY <> Nothing Then
                    sqlQuery = sqlQuery + ur.ux.ln_2 & LIMITstr
                Else
                    sqlQuery = sqlQuery + ur.ux.lO + LIMITstr
                End If
            ElseIf Start <> 0 And finish <> 100 Then
                sqlQuery = sqlQuery + ur.ux.lo_2 & Start & ur.ux.lP
            End If
        End If
        Dim q As String = ur.ux.A
        If sqlQuery = ur.ux.jL + TOP + ur.ux.lp_2 Then
            q = ur.ux.jL + TOP + ur.ux.lQ
        Else
            q = ur.ux.lq_2 + TOP + ur.ux.lR + sqlQuery + ur.ux.lw_2
        End If
        Using MysqlReader As DbDataReader = QueryReaderStart(q, Nothing)
            Try
                While MysqlReader.Read
                    Dim t As Integer = MysqlReader.Item(ur.ux.Je)
                    Dim pcname As String = ur.ux.A
                    Dim idep As String = ur.ux.A
                    Dim eventoid As String = ur.ux.A
                    Dim tipo As String = ur.ux.A
                    Dim descrizione As String = ur.ux.A
                    Dim utente As String = ur.ux.A
                    Dim dominio As String = ur.ux.A
                    Dim processo As String = ur.ux.A
                    Dim fonte As String = ur.ux.A
                    Dim messaggio As String = ur.ux.A
                    Dim datapc As DateTime
                    Dim datapc2 As String = ur.ux.A
                    Try
                        idep = MysqlReader.Item(ur.ux.lT)
                        processo = MysqlReader(ur.ux.iw_2)
                        pcname = MysqlReader(ur.ux.ED)
                        eventoid = MysqlReader(ur.ux.er)
                        ' datapc2 keeps the truncated numeric text of the EI column, as in
                        ' GetEvento, while datapc below holds the lU column converted to DateTime.
                        datapc2 = Int(MysqlReader(ur.ux.EI))
                        messaggio = MysqlReader(ur.ux.r)
                        dominio = MysqlReader(ur.ux.lt_2)
                        utente = MysqlReader(ur.ux.Ct)
                        descrizione = MysqlReader(ur.ux.Ed_2)
                        tipo = MysqlReader(ur.ux.aQ)
                        datapc = MysqlReader(ur.ux.lU)
                        eventoItem = New CommonLibrary.ITAssetTool.DataType.Evento(pcname.ToString().ToUpper, idep, eventoid, tipo, descrizione, utente, dominio, processo, messaggio, datapc2, datapc, t)
                        lista.Add(eventoItem)

                    Catch ex As Exception
                        Console.WriteLine(ur.ux.A)
                    End Try
                End While

            Catch ex As Exception
                MsgBox(ur.ux.lu_2)
            End Try
        End Using
        Return lista.ToArray(GetType(CommonLibrary.ITAssetTool.DataType.Evento))
    End Function


    ''' <summary>
    ''' id_sam and type are concatenated into the query text between ur.ux fragments, and every
    ''' row's ur.ux.lY value is returned. A read error shows a message box and returns what was
    ''' already read.
    ''' </summary>
    Public Function GetTarget(ByVal id_sam As Object, ByVal [type] As Object) As List(Of String)
        Dim sqlQuery As String = ur.ux.lX_1 & id_sam & ur.ux.lx & [type] & ur.ux.aT
        Dim lista As New List(Of String)
        Dim target As String
        Using MysqlReader As DbDataReader = QueryReaderStart(sqlQuery, Nothing)
            Try
                While MysqlReader.Read
                    target = MysqlReader(ur.ux.lY)
                    lista.Add(target)
                End While
            Catch ex As Exception
                MsgBox(ur.ux.ly_2)
            End Try
        End Using
        Return lista
    End Function

    ''' <summary>
    ''' Same as GetTarget, with id_software added to the query text between ur.ux.lZ and ur.ux.aT.
    ''' </summary>
    Public Function GetTargetStrict(ByVal id_sam As Object, ByVal id_software As Object, ByVal [type] As Object) As List(Of String)
        Dim sqlQuery As String = ur.ux.lX_1 & id_sam & ur.ux.lx & [type] & ur.ux.lZ & id_software & ur.ux.aT
        Dim lista As New List(Of String)
        Dim target As String
        Using MysqlReader As DbDataReader = QueryReaderStart(sqlQuery, Nothing)
            Try
                While MysqlReader.Read
                    target = MysqlReader(ur.ux.lY)
                    lista.Add(target)
                End While
            Catch ex As Exception
                MsgBox(ur.ux.ly_2)
            End Try
        End Using
        Return lista
    End Function
End Class
