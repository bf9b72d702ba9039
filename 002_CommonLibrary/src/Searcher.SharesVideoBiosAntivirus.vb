Imports System.Management
Imports CommonLibrary.ITAssetTool.DataType
Imports CommonLibrary.CommonFunctions

Partial Public Class Searcher
    Implements IDisposable


#Region "Device"

#Region "Storage"

#Region "Share"
    ''' <summary>
    ''' Works late-bound: CreateObject builds a COM object from the ur.ux values, and every further
    ''' call and property read goes through CallByName. Without an As clause the function returns
    ''' Object, which holds a List(Of Share).
    ''' </summary>
    Public Shared Function GetShare_new(ByVal Host As String, ByVal user As String, ByVal password As String, ByVal dominio As String)
        Dim wmi = CreateObject(ur.ux.D(), ur.ux.A())
        ' The host name check ignores case. When Host is this machine, the credentials are
        ' overwritten with the ur.ux.A() value, so the check below always takes the host-only
        ' branch.
        If System.Net.Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = ur.ux.A()
            password = ur.ux.A()
        End If
        Dim searcher As Object
        If user = ur.ux.A() Then
            searcher = CallByName(wmi, ur.ux.d_2(), CallType.Get, Host)
        Else
            ' Connects with the supplied user and password. The domain is prefixed with ur.ux.F()
            ' and passed along with the other fixed ur.ux arguments.
            searcher = CallByName(wmi, ur.ux.d_2(), CallType.Get, Host, ur.ux.E_1(), user, password, ur.ux.e(), ur.ux.F() & dominio)
        End If

        Dim tmp As CommonLibrary.ITAssetTool.DataType.Share = Nothing
        Dim lista As New List(Of CommonLibrary.ITAssetTool.DataType.Share)
        ' Runs the query from ur.ux.az() and enumerates the results. Each Report is read only by
        ' property name.
        For Each Report In CallByName(searcher, ur.ux.H(), CallType.Get, ur.ux.az_2())
            ' The first argument is always 0. The timestamp is local time taken per item, so items
            ' in one list can differ slightly.
            tmp = New CommonLibrary.ITAssetTool.DataType.Share(0, CallByName(Report, ur.ux.ap(), CallType.Get), CallByName(Report, ur.ux.aQ(), CallType.Get), CallByName(Report, ur.ux.aZ(), CallType.Get), System.DateTime.Now)
            lista.Add(tmp)
        Next
        Return lista

    End Function

#End Region

#Region "Video"
    ''' <summary>
    ''' Uses the same connection sequence as GetShare_new; only the query and the fields differ.
    ''' </summary>
    Public Shared Function GetVideo_new(ByVal Host As String, ByVal user As String, ByVal password As String, ByVal dominio As String)
        Dim wmi = CreateObject(ur.ux.D(), ur.ux.A())
        If System.Net.Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = ur.ux.A()
            password = ur.ux.A()
        End If

        Dim searcher As Object
        If user = ur.ux.A() Then
            searcher = CallByName(wmi, ur.ux.d_2(), CallType.Get, Host)
        Else
            searcher = CallByName(wmi, ur.ux.d_2(), CallType.Get, Host, ur.ux.E_1(), user, password, ur.ux.e(), ur.ux.F() & dominio)
        End If
        Dim tmp As CommonLibrary.ITAssetTool.DataType.Video = Nothing
        Dim lista As New List(Of CommonLibrary.ITAssetTool.DataType.Video)
        For Each Report In CallByName(searcher, ur.ux.H(), CallType.Get, ur.ux.aw())
            ' Keeps only the text before the first dot: "abc.def" gives "abc", and a value without
            ' a dot is kept whole.
            Dim time() As String = CallByName(Report, ur.ux.aX(), CallType.Get).ToString.Split(".")
            Dim myProvider As New System.Globalization.CultureInfo(ur.ux.q())
            ' ParseExact throws if the text does not fit the ur.ux.R() format. Nothing here
            ' catches it, so one bad item fails the whole call.
            Dim d As Date = Date.ParseExact(time(0), ur.ux.R_1(), myProvider)
            tmp = New CommonLibrary.ITAssetTool.DataType.Video(0, CallByName(Report, ur.ux.ap_2(), CallType.Get), CallByName(Report, ur.ux.ax_2(), CallType.Get), CallByName(Report, ur.ux.aY(), CallType.Get), d, System.DateTime.Now)
            lista.Add(tmp)
        Next
        Return lista

    End Function

#End Region

#Region "BIOS"
    ''' <summary>
    ''' Reads only the machine this runs on, through a GetObject moniker built from ur.ux values.
    ''' </summary>
    Public Shared Function GetBios()
        Dim microbios As String = ur.ux.f_2()
        Dim bioins = CallByName(GetObject(ur.ux.G() & microbios & ur.ux.g_2()), ur.ux.H(), CallType.Get, ur.ux.BA())
        For Each Report In bioins
            ' A failing instance is silently skipped, and the next one is tried.
            Try
                Dim time() As String = CallByName(Report, ur.ux.Ba_2(), CallType.Get).ToString.Split(".")
                Dim myProvider As New System.Globalization.CultureInfo(ur.ux.q())
                ' Returns on the first instance that parses, so any later instances are never
                ' read.
                Return New CommonLibrary.ITAssetTool.DataType.BIOS(CallByName(Report, ur.ux.BB(), CallType.Get), CallByName(Report, ur.ux.Bb_2(), CallType.Get), Date.ParseExact(time(0), ur.ux.R_1(), myProvider))
            Catch ex As Exception
            End Try
        Next
        ' Returns the Boolean False rather than Nothing, so callers must test the result
        ' differently than for GetBios_new.
        Return False
    End Function
    ''' <summary>
    ''' Connects like GetShare_new but returns a single BIOS object, or Nothing when the query
    ''' yields no instances.
    ''' </summary>
    Public Shared Function GetBios_new(ByVal Host As String, ByVal user As String, ByVal password As String, ByVal dominio As String)
        Dim wmi = CreateObject(ur.ux.D(), ur.ux.A())
        If System.Net.Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = ur.ux.A()
            password = ur.ux.A()
        End If
        Dim searcher As Object
        If user = ur.ux.A() Then
            searcher = CallByName(wmi, ur.ux.d_2(), CallType.Get, Host)
        Else
            searcher = CallByName(wmi, ur.ux.d_2(), CallType.Get, Host, ur.ux.E_1(), user, password, ur.ux.e(), ur.ux.F() & dominio)
        End If

        Dim bioins = CallByName(searcher, ur.ux.H(), CallType.Get, ur.ux.BA())
        For Each Report In bioins
            ' There is no Try here, so a failed parse of the first instance throws instead of
            ' falling through to the next one.
            Dim time() As String = CallByName(Report, ur.ux.Ba_2(), CallType.Get).ToString.Split(".")
            Dim myProvider As New System.Globalization.CultureInfo(ur.ux.q())
            Return New CommonLibrary.ITAssetTool.DataType.BIOS(CallByName(Report, ur.ux.BB(), CallType.Get), CallByName(Report, ur.ux.Bb_2(), CallType.Get), Date.ParseExact(time(0), ur.ux.R_1(), myProvider))
        Next
        Return Nothing
    End Function
#End Region

#End Region


#End Region

    ''' <summary>
    ''' Always returns a list, possibly empty. Which connection arguments are used does not depend
    ''' on any parameter.
    ''' </summary>
    Public Shared Function GetAntivirus(Optional ByVal alternative_antivirus As List(Of String) = Nothing) As Object
        Dim wmi = CreateObject(ur.ux.D(), ur.ux.A())
        Dim av_list As New List(Of CommonLibrary.ITAssetTool.DataType.Antivirus)
        Try
            Dim searcher = CallByName(CallByName(wmi, ur.ux.d_2(), CallType.Get, ur.ux.BC(), ur.ux.Bc_2()), ur.ux.H(), CallType.Get, ur.ux.BD_1())

            For Each report In searcher
                Try
                    Dim av_enable As Boolean = False
                    Dim up_to_date As Boolean = False
                    ' Hex gives an uppercase hex string; 397568 becomes "61100". In that example
                    ' Mid(hexv, 2, 2) is "11" and Mid(hexv, 4, 2) is "00".
                    Dim hexv As String = Hex(CallByName(report, ur.ux.Bd(), CallType.Get))
                    ' Characters 2 and 3 set the enabled flag. If they match none of the four
                    ' values, av_enable stays False.
                    If Mid(hexv, 2, 2) = ur.ux.BE() Or Mid(hexv, 2, 2) = ur.ux.Be_2() Then
                        av_enable = True
                    ElseIf Mid(hexv, 2, 2) = ur.ux.BF() Or Mid(hexv, 2, 2) = ur.ux.Bf_2() Then
                        av_enable = False
                    End If

                    ' Characters 4 and 5 are compared with the same BF and BE values, but with the
                    ' opposite meaning from the enabled test.
                    If Mid(hexv, 4, 2) = ur.ux.BF() Then
                        up_to_date = True
                    ElseIf Mid(hexv, 4, 2) = ur.ux.BE() Then
                        up_to_date = False
                    End If

                    Dim av_signature As String = ur.ux.A()
                    ' Any exception while reading or building one entry drops only that entry.
                    Dim tmp As New CommonLibrary.ITAssetTool.DataType.Antivirus(CallByName(report, ur.ux.BG(), CallType.Get), av_signature, av_enable, up_to_date)
                    av_list.Add(tmp)
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception
            ' Reached only when the primary query or its enumeration throws. Entries added before
            ' the failure stay in av_list.
            Dim searcher = CallByName(CallByName(wmi, ur.ux.d_2(), CallType.Get, ur.ux.BC(), ur.ux.Bg_2()), ur.ux.H(), CallType.Get, ur.ux.BH())
            For Each report In searcher
                Try
                    ' The comparison ignores case. A name listed twice adds the product twice.
                    ' When alternative_antivirus is Nothing, the loop throws and the inner Catch
                    ' swallows it, so nothing is added.
                    For Each item In alternative_antivirus
                        If CallByName(report, ur.ux.Bh_2(), CallType.Get).ToString.ToLower = item.ToLower Then

                            Dim av_signature As String = ur.ux.A()
                            ' Both status flags take the ur.ux.aL() value, not anything read from
                            ' the report.
                            Dim tmp As New CommonLibrary.ITAssetTool.DataType.Antivirus(CallByName(report, ur.ux.ap(), CallType.Get), av_signature, ur.ux.aL(), ur.ux.aL())
                            av_list.Add(tmp)
                        End If
                    Next
                Catch ex_1 As Exception

                End Try
            Next
        End Try

        Return av_list

    End Function

End Class
