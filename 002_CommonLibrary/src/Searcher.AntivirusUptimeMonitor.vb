Imports System.Net
Imports System.Security.Cryptography
Imports CommonLibrary.ITAssetTool.DataType
Imports System.DirectoryServices
Imports System.ServiceProcess
Imports System.Management
Imports System.Data.SQLite

Partial Public Class Searcher : Implements IDisposable
    ''' <summary>
    ''' Returns a List of Antivirus (an Object under late binding), filled from the SecurityCenter
    ''' namespace or, if that connection or query fails, by matching names in softwareList. A Host
    ''' that is Nothing throws here, before any Try, and the exception reaches the caller.
    ''' </summary>
    Public Shared Function GetAntivirus_new(ByVal Host As String, ByVal user As String, ByVal password As String, ByVal dominio As String, Optional ByVal alternative_antivirus As List(Of String) = Nothing, Optional ByVal softwareList As List(Of Software) = Nothing, Optional ByVal Antivirus_serv As String = Nothing)
        Dim oWMI = CreateObject(ROOT.cimv2.D(), NOTHING_)
        ' The host name must match exactly, ignoring case. On a match the credentials are cleared
        ' so the connection runs as the current user, because WMI rejects explicit credentials on
        ' local connections. "localhost" or a fully qualified name does not match and keeps the
        ' credentials.
        If Dns.GetHostName().ToUpper() = Host.ToUpper() Then
            user = NOTHING_
            password = NOTHING_
        End If

        Dim AntivirusList = New List(Of ITAssetTool.DataType.Antivirus)
        Try
            Dim query As Object
            If user = NOTHING_ Then
                query = oWMI.ConnectServer(Host, ROOT.SecurityCenter.Z())
            Else
                query = oWMI.ConnectServer(Host, ROOT.SecurityCenter.Z(), user, password, DATA_Value.n, DOMAIN_C.nordaria + dominio)
            End If

            Dim objItems = query.ExecQuery(ROOT.WmiQuery.AntivirusProduct())

            Dim enabled, updated As Boolean

            ' Enumerating the results can itself fail. That failure is outside the per-item Try
            ' and lands in the outer Catch, which then adds fallback entries after any items
            ' already added.
            For Each objitem In objItems
                Try
                    ' Assigning Nothing to a Boolean gives False. So a productState whose digits
                    ' match neither pair below is reported as False, never as unknown.
                    enabled = Nothing
                    updated = Nothing

                    ' Hex gives the state as uppercase hex digits. For productState 266240 it
                    ' gives "41000", so Mid(…,2,2) is "10" and Mid(…,4,2) is "00". The result is
                    ' compared only against the DATA_Value codes.
                    Dim productstete As String = Hex(objitem.productState)
                    If Mid(productstete, 2, 2) = DATA_Value.c Or Mid(productstete, 2, 2) = DATA_Value.c_cl Then
                        enabled = True
                    ElseIf Mid(productstete, 2, 2) = DATA_Value.o Or Mid(productstete, 2, 2) = DATA_Value.o_cl Then
                        enabled = False
                    End If


                    Dim productstete_updated As String = Hex(objitem.productState)
                    If Mid(productstete_updated, 4, 2) = DATA_Value.o Then
                        updated = True
                    ElseIf Mid(productstete_updated, 4, 2) = DATA_Value.c Then
                        updated = False
                    End If
                    ' The Try around each item means an item whose properties cannot be read is
                    ' dropped and the remaining products are still collected.
                    Dim antivirusEntry = New Antivirus(objitem.displayName, NOTHING_, enabled, updated)
                    AntivirusList.Add(antivirusEntry)
                Catch e As Exception
                End Try

            Next
        Catch ex As Exception
            ' Runs only when the WMI step threw. With no softwareList, the caller gets whatever
            ' was collected before the failure, possibly an empty list.
            If softwareList IsNot Nothing Then
                For Each objItem In softwareList
                    Try
                        ' The name comparison ignores case. A name listed twice in
                        ' alternative_antivirus is added twice. If alternative_antivirus is
                        ' Nothing, the loop throws, the per-item Catch swallows it, and nothing is
                        ' added in this pass.
                        For Each alt In alternative_antivirus
                            If objItem.NomeSoftware.ToString().ToLower = alt.ToString().ToLower() Then
                                ' DATA_Value.NotN_N is used for both enabled and updated, because
                                ' no product state exists when only the installed-software list is
                                ' known.
                                Dim atNew As New Antivirus(objItem.NomeSoftware, NOTHING_, DATA_Value.NotN_N, DATA_Value.NotN_N)
                                AntivirusList.Add(atNew)
                            End If
                        Next
                    Catch e As Exception
                    End Try
                Next

                ' Antivirus_serv is checked only when no alternative name matched. If
                ' Antivirus_serv is Nothing, the ToString call throws inside the per-item Try and
                ' the list stays empty.
                If AntivirusList.Count = 0 Then
                    For Each objItem In softwareList
                        Try
                            If objItem.NomeSoftware.ToString().ToLower = Antivirus_serv.ToString().ToLower Then
                                Dim atNew As New Antivirus(objItem.NomeSoftware, NOTHING_, DATA_Value.NotN_N, DATA_Value.NotN_N)
                                AntivirusList.Add(atNew)
                            End If
                        Catch e As Exception
                        End Try
                    Next
                End If
            End If
        End Try

        Return AntivirusList
    End Function

    ''' <summary>
    ''' Uses the same SecurityCenter query and productState decoding as GetAntivirus_new, but
    ''' without the software-list fallback. Any connection or query failure returns an empty list.
    ''' </summary>
    Public Shared Function GetAntivirus_newList(ByVal Host As String, ByVal user As String, ByVal password As String, ByVal dominio As String)
        Dim oWMI = CreateObject(ROOT.cimv2.D(), NOTHING_)
        If Dns.GetHostName().ToUpper() = Host.ToUpper() Then
            user = NOTHING_
            password = NOTHING_
        End If

        Dim AntivirusList = New List(Of ITAssetTool.DataType.Antivirus)
        Try
            Dim query As Object
            If user = NOTHING_ Then
                query = oWMI.ConnectServer(Host, ROOT.SecurityCenter.Z())
            Else
                query = oWMI.ConnectServer(Host, ROOT.SecurityCenter.Z(), user, password, DATA_Value.n, DOMAIN_C.nordaria + dominio)
            End If

            Dim objItems = query.ExecQuery(ROOT.WmiQuery.AntivirusProduct())

            Dim enabled, updated As Boolean


            For Each objitem In objItems
                Try
                    enabled = Nothing
                    updated = Nothing

                    Dim productstete As String = Hex(objitem.productState)
                    If Mid(productstete, 2, 2) = DATA_Value.c Or Mid(productstete, 2, 2) = DATA_Value.c_cl Then
                        enabled = True
                    ElseIf Mid(productstete, 2, 2) = DATA_Value.o Or Mid(productstete, 2, 2) = DATA_Value.o_cl Then
                        enabled = False
                    End If


                    Dim productstete_updated As String = Hex(objitem.productState)
                    If Mid(productstete_updated, 4, 2) = DATA_Value.o Then
                        updated = True
                    ElseIf Mid(productstete_updated, 4, 2) = DATA_Value.c Then
                        updated = False
                    End If

                    Dim antivirusEntry = New Antivirus(objitem.displayName, NOTHING_, enabled, updated)
                    AntivirusList.Add(antivirusEntry)
                Catch e As Exception
                End Try

            Next
        Catch ex As Exception
        End Try

        Return AntivirusList
    End Function

    ''' <summary>
    ''' Measures uptime as this machine's clock minus the target's last boot time. Clock skew
    ''' between the two machines shifts the result by the same amount.
    ''' </summary>
    Public Shared Function GetUpTime_new(ByVal Host As String, ByVal user As String, ByVal password As String, ByVal dominio As String) As TimeSpan
        ' Now is taken before connecting, so time spent on the remote query is not counted as
        ' uptime.
        Dim systemDateUp = [Now]
        Dim systemUpTimeStr As String
        Dim systemUpTime As TimeSpan

        Dim oWMI = CreateObject(ROOT.cimv2.D(), NOTHING_)
        If Dns.GetHostName().ToUpper() = Host.ToUpper() Then
            user = NOTHING_
            password = NOTHING_
        End If

        Try
            Dim query As Object
            If user = NOTHING_ Then
                ' The local connection uses the default namespace. The remote one names
                ' ROOT.cimv2.BI() explicitly and passes the domain credentials.
                query = oWMI.ConnectServer(Host)
            Else
                query = oWMI.ConnectServer(Host, ROOT.cimv2.BI(), user, password, DATA_Value.n, DOMAIN_C.nordaria + dominio)
            End If

            Dim objItems = query.ExecQuery(ROOT.WmiQuery.OperatingSystem_Select())

            ' Only the last row's LastBootUpTime is kept. With no rows the string stays Nothing,
            ' ToDateTime throws, and the Catch leaves systemUpTime at TimeSpan.Zero.
            For Each objitem In objItems
                systemUpTimeStr = objitem.LastBootUpTime
            Next
            ' ManagementDateTimeConverter reads the DMTF offset in the string and returns local
            ' time. This makes the subtraction from Now consistent even when the two machines are
            ' in different time zones.
            Dim systemUpDate As DateTime = ManagementDateTimeConverter.ToDateTime(systemUpTimeStr)
            systemUpTime = systemDateUp.Subtract(systemUpDate)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        Return systemUpTime

    End Function

    ''' <summary>
    ''' The local-only counterpart of GetUpTime_new. It has no Try, so a query or conversion
    ''' failure, including an empty result, propagates to the caller.
    ''' </summary>
    Public Shared Function GetUpTime() As TimeSpan
        Dim systemDateUp = [Now]
        Dim systemUpTimeStr As String
        Dim systemUpTime As TimeSpan
        Dim localPc = ROOT.cimv2.f()
        Dim objPC As Object = GetObject(ROOT.cimv2.G() + localPc + ROOT.cimv2.g_2())
        Dim objColl As Object = objPC.ExecQuery(ROOT.cimv2.Bj())
        For Each objItm In objColl
            systemUpTimeStr = objItm.LastBootUpTime
        Next
        Dim systemUpDate As DateTime = ManagementDateTimeConverter.ToDateTime(systemUpTimeStr)
        systemUpTime = systemDateUp.Subtract(systemUpDate)
        Return systemUpTime
    End Function


    ''' <summary>
    ''' Only the local machine is checked. The result is True at the first Win32_Battery row whose
    ''' BatteryStatus is one of the values Windows reports for a battery (1 to 11). No battery
    ''' rows, or rows whose status cannot be read, give False.
    ''' </summary>
    Public Shared Function GetNotebook()
        Dim localPc = ROOT.cimv2.f()
        Dim objPC As Object = GetObject(ROOT.cimv2.G() + localPc + ROOT.cimv2.g_2())
        Dim objColl As Object = objPC.ExecQuery(ROOT.WmiQuery.Win32_Battery())
        For Each objItm In objColl
            Try
                If objItm.BatteryStatus >= 1 And objItm.BatteryStatus <= 11 Then
                    Return True
                End If
            Catch ex As Exception
            End Try
        Next
        Return False
    End Function


    ''' <summary>
    ''' Returns the diagonal of the first monitor only, in inches rounded to one decimal. If WMI
    ''' lists no monitor, it returns DATA_Value.NotN_N.
    ''' </summary>
    Public Shared Function GetMonitorSize()
        Dim query As Object = GetObject(ROOT.wmi.WmiMonitorBasicDisplayParams()).ExecQuery(ROOT.WmiQuery.WmiMonitorBasicDisplayParams())
        Dim HorizontalSize As Double
        Dim VerticalSize As Double

        For Each obj In query
            ' The sizes are in centimetres, so dividing by 2.54 gives inches. For example, 52 × 29
            ' cm gives 20.47 × 11.42 in, a diagonal of sqrt(549.48) = 23.44, which rounds to 23.4.
            HorizontalSize = obj.MaxHorizontalImageSize / 2.54
            VerticalSize = obj.MaxVerticalImageSize / 2.54
            Return Math.Round(Math.Sqrt((VerticalSize ^ 2) + (HorizontalSize ^ 2)), 1)
        Next

        Return DATA_Value.NotN_N
    End Function

    ''' <summary>
    ''' Unlike the other remote methods, this one has no Try, so a failed connection or query throws
    ''' to the caller. Credentials are only skipped for the local host, never cleared.
    ''' </summary>
    Public Shared Function GetMonitorSize_new(ByVal Host As String, ByVal user As String, ByVal password As String, ByVal dominio As String)

        Dim oWMI = CreateObject(ROOT.cimv2.D(), NOTHING_)
        Dim objPC As Object
        Dim HorizontalSize As Double
        Dim VerticalSize As Double

        If Dns.GetHostName().ToUpper() = Host.ToUpper() Then
            objPC = GetObject(ROOT.wmi.WmiMonitorBasicDisplayParams()).ExecQuery(ROOT.WmiQuery.WmiMonitorBasicDisplayParams())
        Else
            ' The remote path connects to ROOT.wmi.Display() with the domain credentials. The
            ' local path uses the moniker without credentials.
            Dim query As Object = oWMI.ConnectServer(Host, ROOT.wmi.Display(), user, password, DATA_Value.n, DOMAIN_C.nordaria + dominio)
            objPC = query.ExecQuery(ROOT.WmiQuery.WmiMonitorBasicDisplayParams())
        End If

        ' As in GetMonitorSize, the loop returns from its first row, so only one monitor's size is
        ' ever reported.
        For Each objItm In objPC
            HorizontalSize = objItm.MaxHorizontalImageSize / 2.54
            VerticalSize = objItm.MaxVerticalImageSize / 2.54
            Return Math.Round(Math.Sqrt((VerticalSize ^ 2) + (HorizontalSize ^ 2)), 1)
        Next
        Return DATA_Value.NotN_N
    End Function

End Class
