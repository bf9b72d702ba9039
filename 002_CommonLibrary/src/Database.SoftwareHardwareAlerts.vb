' Reads rows into Software objects and writes single rows through named parameters, all as part of
' the partial Database class. The three getters build SQL by joining fixed text pieces with
' optional where, order and limit values. They run that SQL through QueryReaderStart and turn each
' row into a Software. The id column each getter reads depends on whether where contains the ux.ED
' marker. The Add and Update methods pack their arguments into DbParameters with AddParameters,
' run one Query, and report success when Query returns anything but Nothing. RemoveAlertAudit
' first resolves a computer with GetComputer and runs its own query only when one is found.
Imports System.Data.Common
Imports CommonLibrary.ITAssetTool.DataType
Imports ur

Partial Public Class Database
#Region "GETTER"
  Public Function GetSoftware(Optional ByVal where As Object = Nothing, Optional ByVal order As Object = Nothing, Optional ByVal limit As Object = Nothing, Optional ByVal QueryByName As Object = False) As Software()

    Dim sql As String = ux.A
    Dim limit_sql As String = ux.A
    Dim limit_sqlite As String = ux.A

    If limit <> Nothing Then
      ' Two late-bound property reads on limit must give a value greater than 0 before any limit
      ' text is built. If limit's type lacks those properties, CallByName throws here.
      If CallByName(CallByName(limit, ux.En, CallType.Get), ux.EO, CallType.Get) > 0 Then
        ' Only one limit string is filled from limit. On SQL Server it sits right after the
        ' opening select text; otherwise it is appended at the very end, after order.
        If Is_MSSQL Then
          limit_sql = ux.jQ & limit & ux.gb
        End If
        If Not Is_MSSQL Then
          limit_sqlite = ux.IW & limit & ux.gb
        End If
      End If
    End If

    ' The same ux.ED test is repeated in the read loop to pick the id column, so the base query
    ' chosen here and the column read there must stay in step.
    If where Is Nothing OrElse Not where.ToString.Contains(ux.ED) Then
      sql = ux.jL & limit_sql & ux.jq_2
    Else
      If Is_MSSQL Then
        ' On SQL Server the query tail depends on a late-bound call, named by ux.jR_2, on where
        ' with ux.ED as its argument. CBool turns that call's result into the choice between two
        ' tails.
        sql = ux.jL & limit_sql & If(where IsNot Nothing AndAlso CBool(CallByName(where, ux.jR_2, CallType.Get, ux.ED)), ux.jS, ux.jr_3)
      Else
        sql = ux.jL & limit_sql & ux.js_2
      End If
    End If

    If where <> Nothing Then
      ' With QueryByName True, the whole SQL built so far is replaced, so limit_sql and the base
      ' text are dropped. The order and limit_sqlite pieces are still appended afterwards.
      If QueryByName = True Then
        If CallByName(CallByName(where, ux.En, CallType.Get), ux.EO, CallType.Get) > 0 Then
          sql = ux.jT & ManagementDate.vk(where, Nothing, False) & ux.jt_2
        End If
      ElseIf CallByName(CallByName(where, ux.En, CallType.Get), ux.EO, CallType.Get) > 0 Then
        ' Otherwise the value that ManagementDate.vk builds from where is appended after ux.Df.
        sql = sql & ux.Df & ManagementDate.vk(where, Nothing, False)
      End If
    End If

    If order <> Nothing Then
      If CallByName(CallByName(order, ux.En, CallType.Get), ux.EO, CallType.Get) > 0 Then
        sql = sql & ux.jU & order
      End If
    End If
    ' limit_sqlite is added last so it follows any order clause.
    sql = sql & limit_sqlite

    Dim res As Software
    Dim listRes As New ArrayList
    Dim idsoft As List(Of Integer) = New List(Of Integer)

    ' The Using block disposes the reader on every exit. The Catch only rethrows with Throw, which
    ' keeps the stack trace, so errors reach the caller here, unlike in the two other getters.
    Using reader = QueryReaderStart(sql, Nothing)
      Try
        While reader.Read
          If where IsNot Nothing AndAlso where.ToString.Contains(ux.ED) Then
            res = New Software(reader.Item(ux.ju_2), reader(ux.jo), reader(ux.jP), reader(ux.CH), reader(ux.jp_2), reader(ux.EI))
          Else
            res = New Software(reader.Item(ux.Ei_2), reader(ux.jo), reader(ux.jP), reader(ux.CH), reader(ux.jp_2), reader(ux.EI))
          End If
          If Not idsoft.Contains(res.Id_Software) Then
            idsoft.Add(res.Id)
            listRes.Add(res)
          End If
        End While
      Catch ex As Exception
        Throw
      End Try
    End Using

    ' ArrayList.ToArray(Type) returns an Array, and the implicit conversion to Software() relies
    ' on Option Strict being off. When no rows are read, the result is an empty array.
    Return listRes.ToArray(GetType(Software))

  End Function

  ''' <summary>
  ''' The rows come back through the ByRef argument and the Boolean only reports success.
  ''' softwareRes is cleared first, so a caller sees Nothing after a failure.
  ''' </summary>
  Public Function GetSoftwareBool(ByRef softwareRes As Software(),
                                  Optional ByVal where As String = Nothing,
                                  Optional ByVal order As String = Nothing) As Boolean
    softwareRes = Nothing

    Dim sql As String
    If where Is Nothing OrElse Not where.ToString.Contains(ux.ED) Then
      sql = ux.jV
    Else
      sql = ux.jv_2
    End If
    ' In VB a String equals Nothing when it is empty, so an empty where fails this test as well.
    ' Trim also skips a where that holds only spaces.
    If where <> Nothing AndAlso where.Trim.Length > 0 Then
      sql = sql & ux.Df & ManagementDate.vk(where, Nothing, False)
    End If
    If order <> Nothing AndAlso order.Trim.Length > 0 Then
      sql = sql & ux.jU & order
    End If

    Dim res As Software
    Dim listRes As New ArrayList

    Using reader = QueryReaderStart(sql, Nothing)
      Try
        While reader.Read
          If where IsNot Nothing AndAlso where.ToString.Contains(ux.ED) Then
            res = New Software(reader.Item(ux.ju_2), reader(ux.jo), reader(ux.jP), reader(ux.CH), reader(ux.jp_2), reader(ux.EI))
          Else
            res = New Software(reader.Item(ux.Ei_2), reader(ux.jo), reader(ux.jP), reader(ux.CH), reader(ux.jp_2), reader(ux.EI))
          End If
          listRes.Add(res)
        End While
        ' The array is assigned only after every row has been read. A failure part-way through the
        ' loop therefore leaves softwareRes as Nothing.
        softwareRes = listRes.ToArray(GetType(Software))
      Catch ex As Exception
        ' A failure shows a message box and logs the SQL with the error text before returning
        ' False.
        MsgBox(ux.jW, MsgBoxStyle.OkOnly)
        Logger.Log(Logger.ErrorLevel.LOG_ERR, ux.jw_2 & sql & ux.DB & ex.Message, 0)
        Return False
      End Try
    End Using
    Return True
  End Function

  ''' <summary>
  ''' There is no declared return type, so the method returns Object, which holds a List(Of
  ''' Software).
  ''' </summary>
  Public Function GetSoftwareList(Optional ByVal where As Object = Nothing, Optional ByVal order As Object = Nothing)

    Dim sql As String
    If where Is Nothing OrElse Not where.ToString.Contains(ux.ED) Then
      sql = ux.jV
    Else
      sql = ux.jX_2
    End If

    ' AndAlso stops evaluation when where is Nothing, so the late-bound reads never run on it.
    If where <> Nothing AndAlso CallByName(CallByName(where, ux.En, CallType.Get), ux.EO, CallType.Get) > 0 Then
      sql = sql & ux.Df & ManagementDate.vk(where, Nothing, False)
    End If
    If order <> Nothing AndAlso CallByName(CallByName(order, ux.En, CallType.Get), ux.EO, CallType.Get) > 0 Then
      sql = sql & ux.jU & order
    End If

    Dim res As Software
    Dim listRes As New List(Of Software)

    Using reader = QueryReaderStart(sql, Nothing)
      Try
        While reader.Read
          If where IsNot Nothing AndAlso where.ToString.Contains(ux.ED) Then
            res = New Software(reader.Item(ux.ju_2), reader(ux.jo), reader(ux.jP), reader(ux.CH), reader(ux.jp_2), reader(ux.EI))
          Else
            res = New Software(reader.Item(ux.Ei_2), reader(ux.jo), reader(ux.jP), reader(ux.CH), reader(ux.jp_2), reader(ux.EI))
          End If
          listRes.Add(res)
        End While
      Catch ex As Exception
        ' After a failure the message is shown and logged, and the rows read so far are still
        ' returned.
        MsgBox(ux.jx_3, MsgBoxStyle.OkOnly)
        Logger.Log(Logger.ErrorLevel.LOG_ERR, ux.jY & sql & ux.DB & ex.Message, 0)
      End Try
    End Using

    Return listRes
  End Function

#End Region

#Region "SETTER"

  ''' <summary>
  ''' Insert row in computerHW_Processor table
  ''' </summary>
  Public Function AddProcessor(
                              ByVal Id_Computer As Object,
                              ByVal DeviceID As Object,
                              ByVal Name As Object,
                              ByVal Availability As Object,
                              ByVal Architecture As Object,
                              ByVal CpuStatus As Object,
                              ByVal CurrentClockSpeed As Object,
                              ByVal MaxClockSpeed As Object,
                              ByVal L2CacheSize As Object,
                              ByVal DatePC As Object) As Boolean

    Dim params As List(Of DbParameter) = New List(Of DbParameter)
    ' Each dictionary key becomes a parameter name paired with its argument. Name is converted
    ' with ToString, so a Nothing Name throws before any query runs.
    AddParameters(params, New Dictionary(Of String, Object) From {
                      {ux.Gp, Id_Computer},
                      {ux.jy_2, DeviceID},
                      {ux.jZ, Availability},
                      {ux.jz_2, Architecture},
                      {ux.KA, CpuStatus},
                      {ux.Ka_2, CurrentClockSpeed},
                      {ux.KB, MaxClockSpeed},
                      {ux.Kb_2, L2CacheSize},
                      {ux.GQ, Name.ToString.Replace(ux.KC, ux.A).Replace(ux.KC, ux.A)},
                      {ux.fm, DatePC}
                    })

    ' Query returning Nothing is the only failure signal. The debug log below is written whatever
    ' the outcome.
    Dim myre As Object = Query(ux.Kc_2, params.ToArray)
    ' Only the escaped Name goes into the log text; the raw value is what the parameter carries.
    Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ux.KD & Id_Computer & ux.DB & Escape(Name), 0)
    If myre Is Nothing Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' insert row in computerlogicaldisk table
  ''' </summary>
  Public Function AddDisk(ByVal Id_Computer As Object,
                          ByVal Label As Object,
                          ByVal Size As Object,
                          ByVal Free As Object,
                          ByVal DatePC As Object) As Boolean

    Dim params As List(Of DbParameter) = New List(Of DbParameter)
    AddParameters(params, New Dictionary(Of String, Object) From {
                      {ux.Gp, Id_Computer},
                      {ux.Kd_2, Label},
                      {ux.hH, Size},
                      {ux.KE, Free},
                      {ux.fm, DatePC}
                    })

    ' As in AddProcessor, success means Query returned something other than Nothing.
    Dim myre As Object = Query(ux.Ke_2, params.ToArray)
    Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ux.KF & Id_Computer & ux.DB & Escape(Label), 0)
    If myre Is Nothing Then
      Return False
    Else
      Return True
    End If
  End Function

  Public Function AddPhysicalDisk(ByVal Id_Computer As Object,
                          ByVal DeviceId As Object,
                          ByVal FriendlyName As Object,
                          ByVal MediaType As Object,
                          ByVal SerialNumber As Object,
                          ByVal FirmwareVersion As Object,
                          ByVal Size As Object,
                          ByVal DatePC As Object) As Boolean

    Dim params As List(Of DbParameter) = New List(Of DbParameter)
    AddParameters(params, New Dictionary(Of String, Object) From {
                  {ux.Gp, Id_Computer},
                  {ux.Kf_2, DeviceId},
                  {ux.KG, FriendlyName},
                  {ux.Kg_2, MediaType},
                  {ux.KH, SerialNumber},
                  {ux.Kh_2, FirmwareVersion},
                  {ux.hH, Size},
                  {ux.fm, DatePC}
                })

    Dim myre As Object = Query(ux.KI, params.ToArray)
    ' This uses the same log prefix, ux.KF, as AddDisk, so the two kinds of entry look alike in
    ' the log.
    Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ux.KF & Id_Computer & ux.DB & Escape(FriendlyName), 0)
    If myre Is Nothing Then
      Return False
    Else
      Return True
    End If
  End Function

  Public Function AddStartup(ByVal Id_Computer As Object,
                          ByVal Name As Object,
                          ByVal Caption As Object,
                          ByVal Description As Object,
                          ByVal Command As Object,
                          ByVal Location As Object,
                          ByVal UserST As Object,
                          ByVal DatePC As Object) As Boolean

    Dim params As List(Of DbParameter) = New List(Of DbParameter)
    ' Unlike AddProcessor, Name is passed as it is, so Nothing is accepted here.
    AddParameters(params, New Dictionary(Of String, Object) From {
                  {ux.Gp, Id_Computer},
                  {ux.GQ, Name},
                  {ux.Ki_2, Caption},
                  {ux.hi, Description},
                  {ux.KJ, Command},
                  {ux.hJ, Location},
                  {ux.Kj_2, UserST},
                  {ux.fm, DatePC}
                })

    Dim myre As Object = Query(ux.KK, params.ToArray)
    Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ux.Kk_2 & Id_Computer & ux.DB & Escape(Name), 0)
    If myre Is Nothing Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' insert row in alerts table
  ''' </summary>
  ''' <param name="Name">Name alert</param>
  ''' <param name="Query">query of alert</param>
  ''' <param name="Email">email for send mail</param>
  ''' <param name="Concatenation">query concatenation and parent</param>
  ''' <param name="Enabled">enable or disable alert</param>
  ''' <param name="Recurrence">recurrency to return an alert</param>
  ''' <param name="Reset">minutes to reset alert</param>
  ''' <param name="Recover">notify recover</param>
  Public Function AddAlert(
    ByVal ObjectTM As Object,
    ByVal Name As Object,
    ByVal Query As Object,
    ByVal Email As Object,
    ByVal Concatenation As Object,
    ByVal Enabled As Object,
    ByVal Recurrence As Object,
    ByVal Reset As Object,
    ByVal Recover As Object) As Boolean

    Dim params As List(Of DbParameter) = New List(Of DbParameter)
    AddParameters(params, New Dictionary(Of String, Object) From {
                  {ux.KL, ObjectTM},
                  {ux.GQ, Name},
                  {ux.Kl_2, Query},
                  {ux.KM, Email},
                  {ux.Km_2, Concatenation},
                  {ux.GT, Enabled},
                  {ux.KN, Recurrence},
                  {ux.Kn_2, Reset},
                  {ux.KO_1, Recover}
                })

    ' Me is required because the Query parameter hides the class's Query method inside this
    ' function.
    Dim myre As Object = Me.Query(ux.Ko_2, params.ToArray)
    Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ux.KP & ObjectTM & ux.DB & Escape(Name), 0)
    If myre Is Nothing Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' update a alert
  ''' </summary>
  ''' <param name="Name">Name alert</param>
  ''' <param name="Query">query of alert</param>
  ''' <param name="Concatenation">query concatenation and parent</param>
  ''' <param name="Enabled">enable or disable alert</param>
  ''' <param name="Recurrence">recurrency to return an alert</param>
  ''' <param name="Reset">minutes to reset alert</param>
  ''' <param name="Recover">notify recover</param>
  Public Function UpdateAlert(
    ByVal ObjectTM As Object,
    ByVal Name As Object,
    ByVal Query As Object,
    ByVal Concatenation As Object,
    ByVal Enabled As Object,
    ByVal Recurrence As Object,
    ByVal Reset As Object,
    ByVal Recover As Object,
    ByVal old_query As Object) As Boolean

    Dim params As List(Of DbParameter) = New List(Of DbParameter)
    ' Compared with AddAlert there is no Email value, and old_query is added under ux.OldQuery
    ' alongside the new values.
    AddParameters(params, New Dictionary(Of String, Object) From {
                  {ux.KL, ObjectTM},
                  {ux.GQ, Name},
                  {ux.Kl_2, Query},
                  {ux.Km_2, Concatenation},
                  {ux.GT, Enabled},
                  {ux.KN, Recurrence},
                  {ux.Kn_2, Reset},
                  {ux.KO_1, Recover},
                  {ux.OldQuery, old_query}
                })

    ' As in AddAlert, Me.Query reaches the method rather than the Query argument.
    Dim myre As Object = Me.Query(ux.Kp_2, params.ToArray)
    Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ux.Kt_2 & ObjectTM & ux.DB & Escape(Name), 0)
    If myre Is Nothing Then
      Return False
    Else
      Return True
    End If
  End Function

  Public Function AddTabVar(ByVal Code As Object,
                         ByVal Field As Object,
                         ByVal Value As Object) As Boolean

    Dim params As List(Of DbParameter) = New List(Of DbParameter)
    AddParameters(params, New Dictionary(Of String, Object) From {
                      {ux.KU, Code},
                      {ux.Ku_2, Field},
                      {ux.KV, Value}
                    })

    Dim myre As Object = Query(ux.Kv_2, params.ToArray)
    ' The debug entry is skipped for the one Code equal to ux.KW, but the row is still written.
    If Code <> ux.KW Then
      Logger.Log(Logger.ErrorLevel.LOG_DEBUG, ux.Kw_2 & Code & ux.DB & Escape(Field), 0)
    End If

    If myre Is Nothing Then
      Return False
    Else
      Return True
    End If
  End Function

#End Region

#Region "REMOVER"
  Public Function RemoveAlertAudit(Optional ByVal Code As String = "", Optional ByVal Field As String = "", Optional ByVal Value As String = "") As Boolean
    ' Without a Field the method writes a console line and returns False without querying.
    If Field = ux.A Then
      Console.WriteLine(Now & ux.KX)
      Return False
    End If
    Dim myre As Object = Nothing

    ' Field is escaped and joined into the text passed to GetComputer, which is called with False
    ' as its second argument.
    Dim myComputer As Computer() = GetComputer(ux.Kx_2 & Escape(Field) & ux.aT, False)

    ' Only the first matched computer's ComputerName is used. With no match, myre stays Nothing
    ' and the method returns False.
    If myComputer.Count > 0 Then
      ' The query gets an object array of two parameters built with GetParameter, one holding the
      ' computer name and one holding Value.
      myre = Me.Query(ux.KY, New Object() {GetParameter(ux.Ku_2, myComputer(0).ComputerName), GetParameter(ux.KV, Value)})
    End If
    If myre Is Nothing Then
      Return False
    Else
      Return True
    End If
  End Function

#End Region
End Class
