' Queries the database for computers, network data, software, dates, approvals, counts and console
' logs, and also hands status and log values to Query. Most lookups build their query text through
' qcg, append an optional caller filter, read rows from QueryReaderStart inside a Using block, and
' copy one column or one object per row into a list or typed array. Writes go through Query with
' either positional values or DbParameter lists from AddParameter, AddParameters and GetParameter,
' whose provider type follows Is_MSSQL. Many readers catch exceptions per row or per loop, so
' callers receive the rows read before a failure instead of an error.
Imports System.Data.Common
Imports System.Data.SqlClient

Partial Public Class Database

#Region "Startup"
    ''' <summary>
    ''' Collects one column from every row of the startup query, skips empty values, and returns the
    ''' list sorted. The declared return type is Object, so callers receive the List(Of String)
    ''' late-bound.
    ''' </summary>
    Public Function GetComputerStartup()
        Dim query_string As String = qcg("s\A\I\W\Na\_\NK")
        Dim computer As String
        Dim listorder As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            While dr.Read
                Try
                    ' ToString turns a DBNull into an empty string, so null and empty values both
                    ' fail the length test and are left out rather than throwing.
                    If dr(qcg("N\A\Na\K")).ToString.Length > 0 Then
                        computer = dr(qcg("N\A\Na\K")).ToString
                        listorder.Add(computer)
                    End If
                Catch ex As Exception
                    ' A row that fails is logged with the query text and the exception message,
                    ' and reading continues with the next row.
                    Logger.Log(Logger.ErrorLevel.LOG_ERR, qcg("O\A\IW\Q\Sd") & query_string & qcg("Ua\`d\^``\NW\\") & ex.Message, 0)
                End Try

            End While
        End Using


        ' Sort uses the default string comparer, so names are ordered character by character: for
        ' example PC10 lands before PC2.
        listorder.Sort()
        Return listorder
    End Function
#End Region

    ''' <summary>
    ''' Builds one Video per row, with 0 as the first constructor argument, and returns them as a
    ''' typed array; an empty array comes back when no rows match.
    ''' </summary>
    Public Function GetVideo(Optional where = Nothing) As ITAssetTool.DataType.Video()
        Dim query_string As String = qcg("s\E\Db\O")
        ' where is an untyped Optional, so these comparisons are late-bound. An empty string
        ' equals Nothing in Visual Basic and adds no filter. A string of spaces passes this test
        ' but fails the Trim check, so neither case changes the query.
        If where <> Nothing Then
            If where.Trim.Length > 0 Then
                query_string &= qcg("R\G\Nd") & where
            End If
        End If
        Dim arr As New ArrayList
        Dim Video As ITAssetTool.DataType.Video
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            Try
                While dr.Read
                    ' Only one text column goes through ToString before Trim. A DBNull in any
                    ' other trimmed column fails the conversion, the outer Catch ends the loop,
                    ' and the rows read before it are still returned.
                    Video = New ITAssetTool.DataType.Video(0, Trim(dr(qcg("O\a%aO\iO"))), dr(qcg("^dbc`\IL")), Trim(dr(qcg("\O[aP\`\"))), Trim(dr(qcg("\`\")).ToString), dr(qcg("I\M")))
                    arr.Add(Video)
                End While
            Catch ex As Exception
            End Try
        End Using
        ' ArrayList.ToArray with a Type builds an array of that element type, so the result is
        ' Video() rather than Object().
        Return arr.ToArray(GetType(ITAssetTool.DataType.Video))
    End Function

    ''' <summary>
    ''' Returns a column from the first row only. With no rows, or if reading that row throws, the
    ''' initial value set below is returned instead.
    ''' </summary>
    Public Function GetComputerIP(Optional where = Nothing) As String

        Dim IP As String
        Dim query_string As String = qcg("s\N\P\D\A\P")
        If where <> Nothing Then
            If where.Trim.Length > 0 Then
                query_string &= qcg("R\G\Nd") & where
            End If
        End If
        ' Fallback result, kept when no row is read or the assignment below throws.
        Dim sIP As String = qcg("U\Q\A\L")
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            Try
                While dr.Read
                    sIP = dr(qcg("Q\P"))
                    IP = sIP
                    ' Returning from inside the Using block still disposes the reader.
                    Return IP
                End While
            Catch ex As Exception
            End Try
        End Using
        IP = sIP
        Return IP
    End Function

    ''' <summary>
    ''' Follows the same first-row-or-fallback pattern as GetComputerIP, but reads a different
    ''' column and sets the result through the function name with Exit Function.
    ''' </summary>
    Public Function GetIPFromIDCOmputer(Optional where = Nothing) As String
        Dim query_string As String = qcg("s\N\P\D\A\P")
        If where <> Nothing Then
            If where.Trim.Length > 0 Then
                query_string &= qcg("R\G\Nd") & where
            End If
        End If
        Dim sIP As String = qcg("U\Q\A\L")
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            Try
                While dr.Read
                    sIP = dr(qcg("IP``"))
                    GetIPFromIDCOmputer = sIP
                    Exit Function
                End While
            Catch ex As Exception
            End Try
        End Using
        GetIPFromIDCOmputer = sIP
    End Function

    ''' <summary>
    ''' Walks every row and keeps the value from the last one. With no rows, or a failure on the
    ''' first row, hostname is never assigned and Nothing is returned.
    ''' </summary>
    Public Function GetHostnameFromIP(Optional where = Nothing) As String
        Dim hostname As String
        Dim query_string As String = qcg("s\N\P\D\A\P")
        If where <> Nothing Then
            If where.Trim.Length > 0 Then
                query_string &= qcg("R\G\Nd") & where
            End If
        End If
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            Try
                While dr.Read
                    hostname = dr(qcg("NNIPK"))
                End While
            Catch ex As Exception
            End Try
        End Using
        Return hostname
    End Function

    ''' <summary>
    ''' Each of the eight column values reaches the Network constructor as an untyped Object, so
    ''' DBNull handling is left to that constructor. An exception stops reading and returns the rows
    ''' built so far.
    ''' </summary>
    Public Function GetNetwork(Optional where = Nothing) As ITAssetTool.DataType.Network()

        Dim query_string As String = qcg("s\Ld\^``\S")
        If where <> Nothing Then
            If where.Trim.Length > 0 Then
                query_string &= qcg("R\G\Nd") & where
            End If
        End If
        Dim arr As New ArrayList
        Dim network As ITAssetTool.DataType.Network
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            Try
                While dr.Read
                    network = New ITAssetTool.DataType.Network(dr(qcg("O\a%aO\iO")), dr(qcg("[`bL[\o\\")), dr(qcg("[\o\\T`\[N")), dr(qcg("NNIPK")), dr(qcg("N\AN\S")), dr(qcg("N\A\NK")), dr(qcg("s\N[N\SKNa\")), dr(qcg("N\A\NQ\N)")))
                    arr.Add(network)
                End While
            Catch ex As Exception
            End Try
        End Using
        Return arr.ToArray(GetType(ITAssetTool.DataType.Network))
    End Function

    ''' <summary>
    ''' The per-row Try means a failing row, such as a DBNull that Trim cannot convert, is skipped
    ''' while the remaining rows are still added. The List is returned as Object.
    ''' </summary>
    Public Function GetComputerSoftware()
        Dim query_string As String = qcg("s\S_\N\IV\^\N[\[\S_\N\I")
        Dim software_name_array As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            While dr.Read
                Try
                    software_name_array.Add(Trim(dr(qcg("N\A\Na\K"))))
                Catch ex As Exception
                End Try
            End While
        End Using
        Return software_name_array
    End Function

    ''' <summary>
    ''' The default empty string equals Nothing in the test below, so calling without a filter runs
    ''' the base query unchanged.
    ''' </summary>
    Public Function GetIANA(Optional ByVal where As String = "")
        Dim query_string As String = qcg("s\O\Nd\Q")
        If where <> Nothing Then
            If where.Trim.Length > 0 Then
                query_string &= qcg("R\G\Nd") & where
            End If
        End If

        Dim iana_array As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            While dr.Read
                Try
                    ' The value is converted implicitly to String. A DBNull fails that conversion,
                    ' and only that row is skipped.
                    iana_array.Add(dr(qcg("O\\")))
                Catch ex As Exception
                End Try
            End While
        End Using
        Return iana_array
    End Function

    ''' <summary>
    ''' Runs a parameterised lookup with OID bound as the parameter value. Returns the first
    ''' description that can be read, or the initial fallback value when none can.
    ''' </summary>
    Public Function GetOIDDescription(ByVal OID As String)
        Dim query_string As String = qcg("s\O\Nd\Q\Sd")
        Dim description As String = qcg("U\Q\A\L")
        Using dr As DbDataReader = QueryReaderStart(query_string, New Dictionary(Of String, Object) From {{qcg("@Id"), OID}})
            While dr.Read
                Try
                    description = dr(qcg("O\\"))
                    ' Exit While sits inside the Try, so if reading a row throws, the loop moves
                    ' on to the next row instead of stopping.
                    Exit While
                Catch ex As Exception
                End Try
            End While
        End Using
        Return description
    End Function

    ''' <summary>
    ''' Returns one column from every row matching ComputerName as a List(Of String) typed as
    ''' Object. ComputerName is untyped and bound as a parameter value, and a row that fails
    ''' conversion is skipped. GetDateStartup, GetDateShare, GetDateSoftware and GetDateService
    ''' repeat this shape with different query text.
    ''' </summary>
    Public Function GetDateProcess(ByVal ComputerName) As Object
        Dim query_string As String = qcg("s\`bc`a*") & qcg("LOI")
        Dim dato As String
        Dim listorder As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query_string, New Dictionary(Of String, Object) From {{qcg("@ComputerName"), ComputerName}})
            While dr.Read
                Try
                    dato = dr(qcg("`\IN"))
                    listorder.Add(dato)
                Catch ex As Exception
                End Try
            End While
        End Using
        Return listorder
    End Function

    ''' <summary>
    ''' Same row loop and parameter as GetDateProcess, with its own query literal.
    ''' </summary>
    Public Function GetDateStartup(ByVal ComputerName) As Object
        Dim query_string As String = qcg("s\IW\NW\AL") & qcg("LNQO")
        Dim dato As String
        Dim listorder As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query_string, New Dictionary(Of String, Object) From {{qcg("@ComputerName"), ComputerName}})
            While dr.Read
                Try
                    dato = dr(qcg("`\IN"))
                    listorder.Add(dato)
                Catch ex As Exception
                End Try
            End While
        End Using
        Return listorder
    End Function

    ''' <summary>
    ''' Same row loop and parameter as GetDateProcess, with its own query literal.
    ''' </summary>
    Public Function GetDateShare(ByVal ComputerName) As Object
        Dim query_string As String = qcg("s\\Qa`N[@") & qcg("LNQO")
        Dim dato As String
        Dim listorder As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query_string, New Dictionary(Of String, Object) From {{qcg("@ComputerName"), ComputerName}})
            While dr.Read
                Try
                    dato = dr(qcg("`\IN"))
                    listorder.Add(dato)
                Catch ex As Exception
                End Try
            End While
        End Using
        Return listorder
    End Function

    ''' <summary>
    ''' Same row loop and parameter as GetDateProcess, with its own query literal.
    ''' </summary>
    Public Function GetDateSoftware(ByVal ComputerName) As Object
        Dim query_string As String = qcg("s\Ia`\M_\N\IV") & qcg("LNQO")
        Dim dato As String
        Dim listorder As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query_string, New Dictionary(Of String, Object) From {{qcg("@ComputerName"), ComputerName}})
            While dr.Read
                Try
                    dato = dr(qcg("`\IN"))
                    listorder.Add(dato)
                Catch ex As Exception
                End Try
            End While
        End Using
        Return listorder
    End Function

    ''' <summary>
    ''' Same row loop and parameter as GetDateProcess, with its own query literal.
    ''' </summary>
    Public Function GetDateService(ByVal ComputerName) As Object
        Dim query_string As String = qcg("s\OKQ[QaNK") & qcg("LNQO")
        Dim dato As String
        Dim listorder As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query_string, New Dictionary(Of String, Object) From {{qcg("@ComputerName"), ComputerName}})
            While dr.Read
                Try
                    dato = dr(qcg("`\IN"))
                    listorder.Add(dato)
                Catch ex As Exception
                End Try
            End While
        End Using
        Return listorder
    End Function

    ''' <summary>
    ''' Reads a serial value, keeping the last row's value, then adds up its characters with Val,
    ''' which gives 0 for a non-digit. The result is True only when the digits sum to exactly 10:
    ''' 334 gives 3+3+4 = 10 and passes, while 335 gives 11 and fails.
    ''' </summary>
    Public Function GetIfIsLicensed() As Boolean
        Dim islicensed As Boolean = False
        Dim licensekey As String = qcg("s\A_\K\O[[`[aN`\IT`\N`\_\O[\L\N\N`SU}")
        ' Used as the serial when the query returns no rows.
        Dim seriale As String = qcg("U\UQTUQ}U\P")
        Dim somma As Integer = 0
        Try
            Using dr As DbDataReader = QueryReaderStart(licensekey, Nothing)
                While dr.Read
                    seriale = dr(qcg("PPQ_T_]_VU"))
                End While
                For Each c In seriale
                    somma += Val(c)
                Next
            End Using
        Catch ex As Exception : somma = 0 : End Try
        ' Any exception, including a DBNull that cannot become a String, leaves somma at 0, so a
        ' failure reads as unlicensed.
        If somma = 10 Then
            islicensed = True
        Else
            islicensed = False
        End If
        Return islicensed
    End Function

    ''' <summary>
    ''' Wraps GetParameter so callers only append to a list; the provider type follows Is_MSSQL at
    ''' call time.
    ''' </summary>
    Private Sub AddParameter(ByVal paramList As List(Of DbParameter), ByVal key As String, ByVal value As Object)
        paramList.Add(GetParameter(key, value))
    End Sub

    ''' <summary>
    ''' Adds one parameter per dictionary entry, using each key as the parameter name and its value
    ''' as the value.
    ''' </summary>
    Private Sub AddParameters(ByVal paramList As List(Of DbParameter), ByVal keyValues As Dictionary(Of String, Object))
        For Each kvp As KeyValuePair(Of String, Object) In keyValues
            paramList.Add(GetParameter(kvp.Key, kvp.Value))
        Next
    End Sub

    ''' <summary>
    ''' Returns an SqlParameter when Is_MSSQL is true and an SQLiteParameter otherwise. The declared
    ''' return type is Object, so adding the result to a List(Of DbParameter) relies on an implicit
    ''' cast.
    ''' </summary>
    Private Function GetParameter(ByVal key As String, ByVal value As Object)
        Dim parameter
        If Not Is_MSSQL Then
            parameter = New System.Data.SQLite.SQLiteParameter(key, value)
        Else
            parameter = New System.Data.SqlClient.SqlParameter(key, value)
        End If
        Return parameter

    End Function

    ''' <summary>
    ''' Builds a three-digit code from today's day of week whose digits always sum to 10, the same
    ''' sum GetIfIsLicensed accepts, and passes it as a parameter to a query. Returns False only
    ''' when Query returns Nothing.
    ''' </summary>
    Public Function License()
        Dim license_string As String = qcg("U\Q\A\L")
        ' In Visual Basic, converting a DayOfWeek to String gives its number, from 0 for Sunday to
        ' 6 for Saturday.
        license_string = CType(Now.DayOfWeek, String)
        ' For Wednesday (3), Int((10 - 3) / 2) = Int(3.5) = 3, giving 33. The loop then sums 3 + 3
        ' = 6, lastvalue is 10 - 6 = 4, and the final code is 334. For Sunday the code is 055.
        license_string &= Int((10 - CDbl(license_string)) / 2)
        Dim somma As Integer
        Dim lastvalue As Integer
        For Each c In license_string
            somma += Val(c)
        Next
        lastvalue = 10 - somma
        license_string &= lastvalue
        Dim params As New List(Of DbParameter)
        AddParameter(params, qcg("LUNOQUdee"), license_string)
        If CObj(Query(qcg("s\I[N[K\O[[U_\K"), params.ToArray)) Is Nothing Then
            Return False
        End If
        Return True
    End Function
#Region "Report"
    ''' <summary>
    ''' Runs a fixed sequence of statements, with the fourth one chosen by Is_MSSQL. The first
    ''' exception returns False and skips the remaining statements; statements already run are not
    ''' undone here.
    ''' </summary>
    Public Function Prepare_Report() As Boolean
        Try
            Query(qcg("I\UN`\_\K\O[[K\Sa``N\NK\N\A\Na\]_\N[)"))
            Query(qcg("I\UN`\_\K\O[[K\Sa``N\NK\S_\N\I"))
            Query(qcg("I\UN`\_\K\O[[K\Sa``N\NKLa`N\I"))
            If Is_MSSQL Then
                Query(qcg("I\U\N_T`QYLa`N\I]_\N[)"))
            Else
                Query(qcg("I\UN`\_\K\O[[K\Sa``N\NKLa`N\I\`d"))
            End If
            Query(qcg("\SQa\NI\A_\K\O[[_\N\I"))
            Query(qcg("\SQa\NI\A|\ON`\:\OOK_L@NaS"))
            Query(qcg("\SQa\NI\A_1'_na_L@NaS"))
            Query(qcg("\SQa\NI\A_1'"))
            Query(qcg("\SQa\NI\A_1'\N\I"))
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "PC - Management"
    ''' <summary>
    ''' The values are positional, status first and then id_Pc, so they must stay in the order the
    ''' statement expects. Returns True when Query's result is not 0.
    ''' </summary>
    Public Function SetStatusPC(id_Pc As Integer, status As String) As Boolean
        Dim query_string As String
        query_string = qcg("I\Q\O[LN@`\_\K\O[[K\Sa``N\NK_\aS\I")
        Return Query(query_string, New Object() {status, id_Pc}) <> 0
    End Function

    ''' <summary>
    ''' Binds the computer's Serial as a parameter and reads a single number, keeping the last row's
    ''' value; 0 means approved. With no rows, result stays at its default of 0, so the computer is
    ''' reported as approved.
    ''' </summary>
    Public Function GetIfCompletlyApproved(Pc As ITAssetTool.DataType.Computer) As Boolean
        Dim CompletlyApproved As Boolean = False
        Dim query_string As String = qcg("s\NaL@\_\K\O[[K\E_\UW)")
        Dim result As Integer
        Using dr As DbDataReader = QueryReaderStart(query_string, New Dictionary(Of String, Object) From {{qcg("@SerialNumber"), Pc.Serial}})
            While dr.Read
                Try
                    result = dr(qcg("s\O\Na)"))
                Catch ex As Exception
                    ' A row that fails is logged, and result keeps its previous value.
                    Logger.Log(Logger.ErrorLevel.LOG_ERR, qcg("I\Q\O[LN@\_\K\O[[K\E_\UW)") & query_string & qcg("Ua\`d\^``\NW\\") & ex.Message, 0)
                End Try
            End While
        End Using
        If result = 0 Then
            CompletlyApproved = True
        Else
            CompletlyApproved = False
        End If
        Return CompletlyApproved
    End Function

    ''' <summary>
    ''' Id_Pc is an Integer concatenated into the query text between two literals, and DBNull values
    ''' are skipped. There is no Try here, so a reader error reaches the caller.
    ''' </summary>
    Public Function GetSoftwareNotApproved(ByVal Id_Pc As Integer)
        Dim software_array As New List(Of String)
        Dim query_string As String = qcg("I\Q\O[LN@\_\K\O[[K\E`b\[a_\N\I\Sd") & Id_Pc & qcg("aT")
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            While dr.Read
                If Not IsDBNull(dr(qcg("\_\K\O[[K\E`b\[a_\N\I"))) Then
                    software_array.Add(dr(qcg("\_\K\O[[K\E`b\[a_\N\I")).ToString)
                End If
            End While
        End Using
        Return software_array
    End Function

    ''' <summary>
    ''' Same as GetSoftwareNotApproved with its own query text and column. It also tolerates
    ''' QueryReaderStart returning Nothing, which Using accepts without disposing.
    ''' </summary>
    Public Function GetSoftwareNotApprovedT(ByVal Id_Pc As Integer)
        Dim software_array As New List(Of String)
        Dim query_string As String = qcg("I\Q\O[LN@\_\K\O[[K\E`b\[a_\N\I\T\ID\Sd") & Id_Pc & qcg("aT")
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            If dr IsNot Nothing Then
                While dr.Read
                    If Not IsDBNull(dr(qcg("\_\K\O[[K\E`b\[a_\N\I\T\IO"))) Then
                        software_array.Add(dr(qcg("\_\K\O[[K\E`b\[a_\N\I\T\IO")).ToString)
                    End If
                End While
            End If
        End Using
        Return software_array
    End Function

    ''' <summary>
    ''' TABLE and where are concatenated into the query text. Because an empty string equals Nothing
    ''' in Visual Basic, both Nothing and an empty where fall back to the unfiltered form. Returns
    ''' the count from the last row read, or 0 if none is read.
    ''' </summary>
    Public Function GetCount(ByVal TABLE As String, Optional ByVal where As String = Nothing)
        Dim query_string As String = qcg("I\GL%L") & TABLE & qcg("\RQN") & where
        If where = Nothing Then
            query_string = qcg("I\GL%L") & TABLE
        End If
        Dim num As Long
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            Try
                While dr.Read
                    num = dr(qcg("I\G%O)"))
                End While
            Catch ex As Exception
            End Try
        End Using
        Return num
    End Function

    ''' <summary>
    ''' Returns the value from the last row that could be read, or 0 when none could; a row that
    ''' fails to convert is skipped.
    ''' </summary>
    Public Function GetLastId(ByVal TABLE As String)
        Dim query_string As String = qcg("I\KQNSqQ]_") & TABLE
        Dim num As Long = 0
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            While dr.Read
                Try
                    num = dr(qcg("N"))
                Catch ex As Exception
                End Try
            End While
            If num = 0 Then
                num = 0
            End If
        End Using
        Return num
    End Function

    ''' <summary>
    ''' Blank and null values are left out through ToString. Any exception ends reading and returns
    ''' the names gathered so far.
    ''' </summary>
    Public Function GetAntivirusList()
        Dim query_string As String = qcg("I\Sf\P\gf\Ea\``\ED")
        Dim antivirus As String
        Dim listorder As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            Try
                While dr.Read
                    If dr(qcg("\N[_`\Q\[\O")).ToString.Length > 0 Then
                        antivirus = dr(qcg("\N[_`\Q\[\O")).ToString
                        listorder.Add(antivirus)
                    End If
                End While
            Catch ex As Exception
            End Try
        End Using
        Return listorder
    End Function

    ''' <summary>
    ''' Each value is turned into text with ToString, so DBNull rows appear as empty strings rather
    ''' than being dropped.
    ''' </summary>
    Public Function GetConsoleLog()
        Dim query_string As String = qcg("s\K\ON`ON[@")
        Dim logs As New List(Of String)
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            Try
                While dr.Read
                    logs.Add(dr(qcg("O\\")).ToString)
                End While
            Catch ex As Exception
            End Try
        End Using
        Return logs
    End Function

    ''' <summary>
    ''' Values are positional: message text, type and PC date, in that order. The caller gets
    ''' Query's raw result.
    ''' </summary>
    Public Function WriteConsoleLog(stringa As String, type As String, datePC As String)
        Dim query_string As String = qcg("KQ]N[\I\K\ON`ONOK_CeEN`ON[@ee_%eee")
        Return Query(query_string, New Object() {stringa, type, datePC})
    End Function

    ''' <summary>
    ''' Runs one fixed statement through Query and returns its result.
    ''' </summary>
    Public Function GetConsoleLogPurge()
        Dim query_string As String = qcg("KQ]N[\I\K\ON`ON[@ee_%eeKQ]N[\I\K\ON`ON[@eeLX~eK`N\Wa\WI\KQNN[@ee")
        Return Query(query_string)
    End Function

    ''' <summary>
    ''' TABLE, campo and where go straight into the query text, with the same Nothing-or-empty
    ''' fallback as GetCount. Returns the last row's value, or 0 when reading fails or no row is
    ''' read.
    ''' </summary>
    Public Function GetMax(ByVal TABLE As String, ByVal campo As String, Optional ByVal where As String = Nothing)
        Dim query_string As String = qcg("I\NuqKQ]") & campo & qcg("K\ON`ON[@") & TABLE & qcg("\RQN") & where
        If where = Nothing Then
            query_string = qcg("I\NuqKQ]") & campo & qcg("K\ON`ON[@") & TABLE
        End If
        Dim num As Long
        Using dr As DbDataReader = QueryReaderStart(query_string, Nothing)
            Try
                While dr.Read
                    num = dr(qcg("I\NuqK(ON)"))
                End While
            Catch ex As Exception
                Return 0
            End Try
        End Using
        Return num
    End Function

    ''' <summary>
    ''' Brings the connection from GetConnessione to the Open state before querying, then returns
    ''' the trimmed column value of every row as an ArrayList.
    ''' </summary>
    Function GetConnected()
        Dim query_string As String = qcg("s\Q[(bK_")

        If Not query_string.Contains(qcg("0]")) Then
            query_string += qcg("N\I\ON_NSa\q_KNNaQXX]")
        End If
        Dim Connected As New ArrayList
        Dim online As String
        Dim mConn As DbConnection = GetConnessione()

        ' Closing first resets a connection in any non-Open state, such as Broken, because ADO.NET
        ' Open expects a Closed connection.
        If mConn.State <> ConnectionState.Open Then
            mConn.Close()
            mConn.Open()
        End If

        ' If the connection still reports Connecting, the code waits ten seconds before querying.
        If mConn.State = ConnectionState.Connecting Then
            Threading.Thread.Sleep(10000)
        End If

        ' The reader is disposed in Finally rather than by Using, and rows read before an
        ' exception are still returned.
        Dim dr As DbDataReader = QueryReaderStart(query_string, Nothing)
        Try
            While dr.Read
                online = Trim(dr(qcg("Q\P")).ToString.Replace(qcg("@"""""), qcg("U\Q\A\L")))
                Connected.Add(online)
            End While
        Catch ex As Exception
        Finally
            If dr IsNot Nothing Then dr.Dispose()
        End Try
        Return Connected
    End Function
#End Region

End Class
