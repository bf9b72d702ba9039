Imports System.Net
Imports System.Security.Cryptography
Imports System.DirectoryServices
Imports CommonLibrary.ITAssetTool
Imports CommonLibrary.ITAssetTool.DataType
Imports System.Data.SqlClient
Imports System.Management
Partial Public Class Searcher

  ''' <summary>
  ''' Returns a List(Of Evento) typed as Object, built in two passes over the security log records
  ''' fetched by one query. The first pass only collects user and time pairs from 4634 records. The
  ''' second pass builds sign-in, sign-out, failure and account-change events, and the lists
  ''' declared below carry state between records. Because of that, the order in which the records
  ''' are walked changes which events are kept.
  ''' </summary>
  Public Shared Function read_event_new(admin As String, Host As String, user As String, password As String, dominio As String, lastdate As String,
                                         selective As Boolean) As Object
    ' Each piece of admin is inserted twice into the query fragment when selective is True;
    ' otherwise the pieces are not used.
    Dim Adminns = Split(admin, ur.ux.I())
    Dim lista As New List(Of Evento)
    ' Names of users for whom a sign-in event was emitted. A sign-out is only reported for a user
    ' found here or in comentario.
    Dim UsuariosDentro As New List(Of String)
    ' Domain values taken from explicit-credential sign-ins. They are matched against sign-out
    ' user names the same way UsuariosDentro is.
    Dim comentario As New List(Of String)
    ' Epoch strings of seconds that already produced a sign-in event. A second sign-in record in
    ' the same second triggers the replacement logic instead of a plain add.
    Dim sec As New List(Of String)
    ' Filled only by the first pass with a user name and an epoch joined together. It is later
    ' split on "|" to stop an explicit-credential sign-in from being reported when a 4634 record
    ' exists for the same user and second.
    Dim evehistory As New List(Of String)
    ' Users whose sign-out was already emitted. Only the first qualifying sign-out per user is
    ' returned per call.
    Dim evehistoryset As New List(Of String)

    ' Late-bound COM object. The connection, the query and every property read below go through
    ' CallByName, so member names are resolved at run time and a wrong one fails only when called.
    Dim locator = CreateObject(ur.ux.D(), ur.ux.A())

    ' When Host is the machine running this code, both credentials are replaced, so the next
    ' statement takes the host-only connect branch.
    If (Dns.GetHostName().ToUpper = Host.ToUpper()) Then
      user = ur.ux.A()
      password = ur.ux.A()
    End If

    ' Two call shapes: host only when user equals ur.ux.A(), otherwise host plus credentials and a
    ' value built by prefixing dominio.
    Dim oTarget = If(user = ur.ux.A(), CallByName(locator, ur.ux.d_2(), CallType.Method, Host),
               CallByName(locator, ur.ux.d_2(), CallType.Method, Host, ur.ux.E_1(), user, password, ur.ux.e(), ur.ux.F() & dominio))
    Dim timelastdate As String = ur.ux.A()

    ' With no usable lastdate, the window starts two days before the current local time.
    If lastdate = ur.ux.A() Or lastdate = ur.ux.i_2() Then
      Dim date1 As DateTime = Now
      Dim date2 As DateTime = date1.AddDays(-2)
      timelastdate = date2.ToString(ur.ux.J()) & ur.ux.j_2()
    Else
      Dim date1 As DateTime = Now
      ' hd is taken from the current hour before date1 is overwritten. Example: at 14:00, hd is
      ' 11, so the start becomes lastdate minus 1 day minus 11 hours. At 01:00, hd is -2 and
      ' AddHours moves the start 2 hours later.
      Dim hd = date1.Hour - 3
      date1 = ManagementDate.EpochToDateTime(lastdate)
      date1 = date1.AddDays(-1)
      date1 = date1.AddHours(-hd)
      ' The formatted threshold plus its suffix is spliced into the query text that is assembled
      ' further down.
      timelastdate = date1.ToString(ur.ux.K()) & ur.ux.k_2()
    End If

    'Creamos eventos con logon fallidos
    Dim adminFilter = ur.ux.A()
    Dim cont = 0

    ' One clause is built per admin entry. cont tracks the position so the separator from
    ' ur.ux.N() goes only between entries; for example, three entries get two separators.
    If selective = True Then
      adminFilter = ur.ux.L()
      For Each domain In Adminns
        cont += 1
        adminFilter &= ur.ux.l_2() & domain & ur.ux.M() & domain & ur.ux.m_2()
        If cont < Adminns.Length Then adminFilter &= ur.ux.N_1()
      Next
      adminFilter &= ur.ux.n()
    End If

    ' This closing piece is always appended, so with selective it ends up appended twice.
    adminFilter &= ur.ux.n()

    ' The full query text: prefix, time threshold, the optional admin fragment, then the suffix.
    Dim query As String = ur.ux.O() & timelastdate & ur.ux.o_2() & adminFilter & ur.ux.P()

    Dim result = CallByName(oTarget, ur.ux.H(), CallType.Method, query)

    ' The results are copied into a list so they can be walked twice and reversed. Nothing entries
    ' are dropped on the way.
    Dim registros As New List(Of Object)

    ' An exception while enumerating stops the copy but keeps every record read before it, so the
    ' method still returns partial results.
    Try
      For Each p As Object In result
        If p IsNot Nothing Then
          registros.Add(p)
        End If
      Next
    Catch ex As Exception
      ' Only the last five characters of the stack trace are logged, with the message; execution
      ' continues with whatever was collected.
      Dim linea = Right(New StackTrace(ex, True).ToString(), 5)
      Console.WriteLine(Now & ur.ux.p_2() & linea)
      Console.WriteLine(ex.Message)
    End Try

    ' First pass: only 4634 records are considered, and each one feeds evehistory.
    For Each objitem As Object In registros
      ' The timestamp property is cut at the first "." so only the part before the fraction is
      ' parsed with the exact format.
      Dim timegenerated = CallByName(objitem, ur.ux.Q_1(), CallType.Get).ToString.Split("."c)
      ' A fixed culture keeps the parse independent of the machine's regional settings; the result
      ' is then converted to local time.
      Dim day As DateTime = DateTime.ParseExact(timegenerated(0), ur.ux.R_1(), New Globalization.CultureInfo(ur.ux.q()))
      day = day.ToLocalTime
      ' vec is read by fixed positions, such as 6, 8, 14, 19 and 27. A record with fewer entries
      ' throws IndexOutOfRange, which the surrounding Try swallows.
      Dim vec As String() = CallByName(CallByName(objitem, ur.ux.r(), CallType.Get), ur.ux.S(), CallType.Method, ur.ux.s_2())
      If CallByName(objitem, ur.ux.T(), CallType.Get) = 4634 Then
        Try
          ' nn holds the index as a String. When the marker is not found it holds -1, and the
          ' comparison with 0 converts it back to a number, so -1 and 0 both skip the field.
          Dim nn As String = vec(6).LastIndexOf(ur.ux.t_2())
          If nn > 0 Then
            ' Takes the text after the last marker, removes ur.ux.U(), and keeps only what comes
            ' before the first carriage return.
            Dim u = vec(6).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)
            If u(0).Trim.StartsWith(ur.ux.u_2()) Then
              evehistory.Add(u(0).ToString & ur.ux.V() & ManagementDate.DateTimeToEpoch(day))
            End If
          End If
        Catch ex As Exception

        End Try
      End If
    Next

    ' Second pass runs over the records in reverse of the order they were returned. Lastuserkick,
    ' sec and evehistoryset all depend on this order.
    registros.Reverse()

    ' Set by a 4648 record and cleared when an explicit-credential sign-in is paired with it, so
    ' one 4648 pairs with at most one later sign-in.
    Dim Lastuserkick As String = ur.ux.A()
    For Each objitem As Object In registros
      ' Each record has its own Try, so a malformed record is skipped without losing the events
      ' already built from earlier ones.
      Try
        Dim timegenerated = CallByName(objitem, ur.ux.Q_1(), CallType.Get).ToString.Split("."c)
        Dim day As DateTime = DateTime.ParseExact(timegenerated(0), ur.ux.R_1(), New Globalization.CultureInfo(ur.ux.q()))
        day = day.ToLocalTime
        Dim vec As String() = CallByName(CallByName(objitem, ur.ux.r(), CallType.Get), ur.ux.S(), CallType.Method, ur.ux.s_2())
        ' Logon type. It stays 0 unless one of the probes below finds a numeric value, and 0 never
        ' passes the type check.
        Dim ns = 0

        ' Sign-in records: ids 528, 4624 or 4648 whose text contains ur.ux.v() or ur.ux.W(), and
        ' not ur.ux.w(). The id group and the text group are combined with And; the exclusion is
        ' applied with AndAlso.
        If (CallByName(objitem, ur.ux.T(), CallType.Get) = 528 Or
          CallByName(objitem, ur.ux.T(), CallType.Get) = 4624 Or
          CallByName(objitem, ur.ux.T(), CallType.Get) = 4648) And
          (CallByName(objitem, ur.ux.r(), CallType.Get).ToString.Contains(ur.ux.v_2()) Or CallByName(objitem, ur.ux.r(), CallType.Get).ToString.Contains(ur.ux.W_1())) AndAlso
          Not CallByName(objitem, ur.ux.r(), CallType.Get).ToString.Contains(ur.ux.w()) Then
          '4624

          Dim origen = 0
          ' userb records which probe matched. The probes run in order and each overwrites the
          ' previous one, so the last match decides the branch.
          Dim userb = ur.ux.A()

          ' For 4648, the user at position 19 is remembered for pairing with a following sign-in
          ' that carries the ur.ux.y() text.
          If CallByName(objitem, ur.ux.T(), CallType.Get) = 4648 Then
            Try
              Dim nn As String = vec(19).LastIndexOf(ur.ux.t_2())
              If nn > 0 Then
                Dim u = vec(19).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)
                If u(0).Trim.StartsWith(ur.ux.u_2()) Then
                  Lastuserkick = u(0)
                End If
              End If
            Catch ex As Exception

            End Try
          End If

          ' The first three probes read the logon type after the marker at position 8. Each checks
          ' for ur.ux.u() at a different position (6, 14, 16). Example: if both 6 and 14 contain
          ' it, userb ends as ur.ux.x().
          Try
            Dim nn As String = vec(8).LastIndexOf(ur.ux.t_2())
            If nn > 0 Then
              origen = vec(8).Substring(nn + 1).Trim
              ' Comparison binds tighter than Not, so this reads Not (IsNumeric(origen) = False),
              ' which is true exactly when origen is numeric.
              If Not IsNumeric(origen) = False And vec(6).ToString.Contains(ur.ux.u_2()) Then
                userb = ur.ux.X()
                ns = origen
              End If
            End If
          Catch ex As Exception
          End Try


          Try
            Dim nn As String = vec(8).LastIndexOf(ur.ux.t_2())
            If nn > 0 Then
              origen = vec(8).Substring(nn + 1).Trim
              If Not IsNumeric(origen) = False And vec(14).ToString.Contains(ur.ux.u_2()) Then
                userb = ur.ux.x_2()
                ns = origen
              End If
            End If
          Catch ex As Exception
          End Try

          Try
            Dim nn As String = vec(8).LastIndexOf(ur.ux.t_2())
            If nn > 0 Then
              origen = vec(8).Substring(nn + 1).Trim
              If Not IsNumeric(origen) = False And vec(16).ToString.Contains(ur.ux.u_2()) Then
                userb = ur.ux.Y()
                ns = origen
              End If
            End If
          Catch ex As Exception
          End Try

          ' The fourth probe reads the logon type from position 9 and checks the whole record text
          ' instead of one entry.
          Try
            Dim nn As String = vec(9).LastIndexOf(ur.ux.t_2())
            If nn > 0 Then
              origen = vec(9).Substring(nn + 1).Trim
              If Not IsNumeric(origen) = False And CallByName(objitem, ur.ux.r(), CallType.Get).ToString.Contains(ur.ux.y_2()) Then
                userb = ur.ux.Z_1()
                ns = origen
              End If
            End If
          Catch ex As Exception

          End Try

          ' Only logon types 2, 10 and 11 (interactive, remote interactive, cached interactive)
          ' produce a sign-in event.
          If ns = 2 Or ns = 10 Or ns = 11 Then
            Dim computer = ur.ux.A()
            ' This branch takes the computer from position 14 and the user from position 6, and
            ' adds without checking sec for a same-second duplicate.
            If userb = ur.ux.X() Then
              Try
                Dim nn As String = vec(14).LastIndexOf(ur.ux.t_2())
                If nn > 0 Then
                  computer = vec(14).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)(0).Trim
                  nn = vec(6).LastIndexOf(ur.ux.t_2())
                  Dim usuario = vec(6).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)
                  UsuariosDentro.Add(usuario(0).Trim)

                  ' The first argument is the source computer and the third is the ur.ux.z()
                  ' prefix plus the event id. The full record text becomes the message, and the
                  ' epoch and local time of the record are passed as well.
                  Dim evento = New Evento(computer, ur.ux.A(), ur.ux.z() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
                  lista.Add(evento)

                End If

              Catch ex As Exception
              End Try
            End If

            ' This branch requires the user at position 14 to start with ur.ux.u(), and takes the
            ' computer from position 22.
            If userb = ur.ux.x_2() Then
              Try
                Dim nn As String = vec(14).LastIndexOf(ur.ux.t_2())
                If (nn > 0) Then
                  Dim usuario = vec(14).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)
                  If usuario(0).Trim.StartsWith(ur.ux.u_2()) Then


                    nn = vec(22).LastIndexOf(ur.ux.t_2())
                    computer = vec(22).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)(0).Trim

                    ' The first sign-in in a given second is added and the second is marked in
                    ' sec. A later one in the same second is also added, then one earlier entry
                    ' from that second is removed.
                    If Not sec.Contains(ManagementDate.DateTimeToEpoch(day).ToString) Then

                      UsuariosDentro.Add(usuario(0).Trim)

                      Dim evento = New Evento(computer, ur.ux.A(), ur.ux.z() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
                      lista.Add(evento)
                      sec.Add(ManagementDate.DateTimeToEpoch(day).ToString)
                    Else

                      UsuariosDentro.Add(usuario(0).Trim)

                      Dim evento = New Evento(computer, ur.ux.A(), ur.ux.z() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)

                      lista.Add(evento)

                      ' uio ends at the index of the first entry whose message contains ur.ux.aA()
                      ' and whose Datepc equals this second; it can be the entry just added. If
                      ' there is no match, ent stays False and nothing is removed.
                      Dim uio = 0
                      Dim ent = False
                      For Each titem In lista
                        If titem.Message.Contains(ur.ux.aA()) And ManagementDate.DateTimeToEpoch(day).ToString = titem.Datepc Then
                          ent = True
                          Exit For
                        End If
                        uio += 1
                      Next

                      If ent = True Then
                        lista.RemoveAt(uio)
                      End If


                    End If

                  End If
                End If
              Catch ex As Exception

              End Try
            End If

            ' Same flow as the previous branch, but using positions 16 and 24. The same-second
            ' removal targets the first entry whose message lacks ur.ux.aA().
            If userb = ur.ux.Y() Then
              Try
                Dim nn As String = vec(16).LastIndexOf(ur.ux.t_2())
                If (nn > 0) Then
                  Dim usuario = vec(16).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)
                  If usuario(0).Trim.StartsWith(ur.ux.u_2()) Then


                    nn = vec(24).LastIndexOf(ur.ux.t_2())
                    computer = vec(24).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)(0).Trim

                    If Not sec.Contains(ManagementDate.DateTimeToEpoch(day).ToString) Then

                      UsuariosDentro.Add(usuario(0).Trim)

                      Dim evento = New Evento(computer, ur.ux.A(), ur.ux.z() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
                      lista.Add(evento)
                      sec.Add(ManagementDate.DateTimeToEpoch(day).ToString)
                    Else

                      UsuariosDentro.Add(usuario(0).Trim)

                      Dim evento = New Evento(computer, ur.ux.A(), ur.ux.z() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)

                      lista.Add(evento)

                      Dim uio = 0
                      Dim ent = False
                      For Each titem In lista
                        If Not titem.Message.Contains(ur.ux.aA()) And ManagementDate.DateTimeToEpoch(day).ToString = titem.Datepc Then
                          ent = True
                          Exit For
                        End If
                        uio += 1
                      Next

                      If ent = True Then
                        lista.RemoveAt(uio)
                      End If


                    End If
                  End If
                End If
              Catch ex As Exception
              End Try
            End If


            ' Explicit-credential sign-in: the user comes from position 20, the domain from 21,
            ' and the name compared with Lastuserkick from 27. The computer comes from position 4
            ' with ur.ux.aa() removed.
            If userb = ur.ux.Z_1() And CallByName(objitem, ur.ux.r(), CallType.Get).ToString.Contains(ur.ux.y_2()) Then
              Try
                Dim nn As String = vec(27).LastIndexOf(ur.ux.t_2())
                If (nn > 0) Then
                  Dim userlista = vec(27).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)
                  nn = vec(20).LastIndexOf(ur.ux.t_2())
                  Dim usuario = vec(20).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)
                  nn = vec(21).LastIndexOf(ur.ux.t_2())
                  Dim domain = vec(21).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)

                  If usuario(0).Trim.StartsWith(ur.ux.u_2()) Then
                    nn = vec(4).LastIndexOf(ur.ux.t_2())
                    computer = vec(4).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)(0).Trim.Replace(ur.ux.aa_2(), ur.ux.A())

                    If userb = ur.ux.Z_1() Then
                      ' The event is emitted only when the last 4648 user matches, no first-pass
                      ' 4634 has this user and second, and this second is not yet in sec. Example:
                      ' a 4634 for the same user at epoch second 1000 suppresses a sign-in at
                      ' 1000.
                      If Lastuserkick = userlista(0).Trim() Then
                        Dim existe = False
                        For Each it As String In evehistory
                          Dim entity = it.Split("|"c)
                          If entity(0) = usuario(0) And ManagementDate.DateTimeToEpoch(day).ToString = entity(1) Then
                            existe = True
                          End If
                        Next

                        If existe = False And Not sec.Contains(ManagementDate.DateTimeToEpoch(day).ToString) Then

                          Lastuserkick = ur.ux.A()
                          UsuariosDentro.Add(usuario(0).Trim)
                          ' The domain is stored so that a later sign-out under that name also
                          ' counts as matched.
                          comentario.Add(domain(0).Trim)
                          Dim evento = New Evento(computer, ur.ux.A(), ur.ux.z() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
                          lista.Add(evento)
                          sec.Add(ManagementDate.DateTimeToEpoch(day).ToString)

                        End If
                      End If
                    Else
                      Lastuserkick = ur.ux.A()
                      UsuariosDentro.Add(usuario(0).Trim)
                      Dim evento = New Evento(computer, ur.ux.A(), ur.ux.z() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
                      lista.Add(evento)
                    End If
                  End If
                End If
              Catch ex As Exception
              End Try

            End If
          End If
        End If


        ' Sign-out records: ids 538, 551 or 4647, excluding text with ur.ux.w(). The user at
        ' position 6 must have signed in earlier in this walk.
        If (CallByName(objitem, ur.ux.T(), CallType.Get) = 538 Or CallByName(objitem, ur.ux.T(), CallType.Get) = 551 Or CallByName(objitem, ur.ux.T(), CallType.Get) = 4647) AndAlso
  Not CallByName(objitem, ur.ux.r(), CallType.Get).ToString.Contains(ur.ux.w()) Then

          Try
            Dim nn As String = vec(6).LastIndexOf(ur.ux.t_2())
            If nn > 0 Then

              Dim dd = vec(6).Substring(nn + 1).Replace(ur.ux.U(), ur.ux.A()).Split(vbCr)
              Dim exent = False
              Dim userx = dd(0).Trim
              For Each item In UsuariosDentro
                If item = userx Then
                  exent = True
                  Exit For
                End If
              Next

              For Each item In comentario
                If item = userx Then
                  exent = True
                  Exit For
                End If
              Next

              If exent = True Then

                Dim usercierre As Evento = Nothing

                ' 538 and 551 build the event in this branch; 4647 builds an identical one in the
                ' next. The Host parameter stands in for the computer.
                If CallByName(objitem, ur.ux.T(), CallType.Get) = 538 Or CallByName(objitem, ur.ux.T(), CallType.Get) = 551 Then
                  usercierre = New Evento(Host, ur.ux.A(), ur.ux.aB() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
                End If

                If CallByName(objitem, ur.ux.T(), CallType.Get) = 4634 Or CallByName(objitem, ur.ux.T(), CallType.Get) = 4647 Then
                  usercierre = New Evento(Host, ur.ux.A(), ur.ux.aB() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
                End If

                ' Keeps only the first sign-out per user for the whole call; later sign-outs by
                ' the same user are dropped.
                If Not usercierre Is Nothing Then
                  Dim resp = False
                  For Each item In evehistoryset
                    If item = userx Then
                      resp = True
                    End If
                  Next
                  If resp = False Then
                    evehistoryset.Add(userx)

                    ' A 551 is recorded once, by the 551 block below.
                    If CallByName(objitem, ur.ux.T(), CallType.Get) <> 551 Then lista.Add(usercierre)

                  End If
                End If

              End If


            End If
          Catch ex As Exception

          End Try

        End If


        ' Failed sign-ins, lockouts and account or group changes are added without any user
        ' matching. The only requirement is the marker at position 6.
        If (CallByName(objitem, ur.ux.T(), CallType.Get) = 529 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 644 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4625 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4740 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4720 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4722 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4723 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4724 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4725 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4726 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4727 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4728 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4729 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4730 Or
      CallByName(objitem, ur.ux.T(), CallType.Get) = 4767) Then

          Try
            Dim nn As String = vec(6).LastIndexOf(ur.ux.t_2())
            If nn > 0 Then
              Dim usercierre As Evento = Nothing


              ' Each id picks its own prefix, and some share one: 529 with 4625, and 644 with
              ' 4740. Every id in the filter has a branch, so the event added at the end is never
              ' Nothing.
              If CallByName(objitem, ur.ux.T(), CallType.Get) = 529 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.ab_2() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If

              If CallByName(objitem, ur.ux.T(), CallType.Get) = 644 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.aC() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If

              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4625 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.ab_2() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If
              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4740 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.aC() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If

              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4767 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.ac_2() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If


              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4720 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.aD() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If

              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4722 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.ad_2() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If
              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4723 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.aE() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If
              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4724 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.ae_2() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If
              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4725 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.aF() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If
              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4726 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.af_2() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If
              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4727 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.aG() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If
              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4728 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.ag_2() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If
              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4729 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.aH() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If
              If CallByName(objitem, ur.ux.T(), CallType.Get) = 4730 Then
                usercierre = New Evento(Host, ur.ux.A(), ur.ux.ah_2() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
              End If
              lista.Add(usercierre)
            End If

          Catch ex As Exception

          End Try

        End If


        ' A 551 record is added here, not by the sign-out block, which only marks its user as
        ' signed out. This one uses the text before the first "." of the ur.ux.aI() property as its
        ' first argument.
        If CallByName(objitem, ur.ux.T(), CallType.Get) = 551 Then
          Dim eve As Evento = Nothing
          Dim det As String
          det = CallByName(objitem, ur.ux.aI(), CallType.Get)
          Try
            Dim det2 = det.Split("."c)

            Console.WriteLine(det2(0).Trim)
            eve = New Evento(det2(0).Trim, ur.ux.A(), ur.ux.aB() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
          Catch ex As Exception
            ' Reached only if det is Nothing or the constructor throws; Split on a non-null string
            ' always yields at least one element.
            eve = New Evento(det, ur.ux.A(), ur.ux.aB() & CallByName(objitem, ur.ux.T(), CallType.Get), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), ur.ux.A(), CallByName(objitem, ur.ux.r(), CallType.Get).ToString, ManagementDate.DateTimeToEpoch(day), day, 0)
          End Try

          lista.Add(eve)

        End If

      Catch ex As Exception

      End Try
    Next


    ' Events appear in the order they were created during the reversed walk, minus any entries
    ' removed by the same-second replacement.
    Return lista
  End Function

End Class
