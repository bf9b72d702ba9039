Imports System.Net
Imports CommonLibrary.ITAssetTool.DataType

Partial Public Class Searcher
    Implements IDisposable

    ''' <summary>
    ''' Enumerates Win32_Printer instances on the connection built from k.A, the SecreTa value and
    ''' k.T, and returns them as a list of Printer objects. Each printer is read in two separate Try
    ''' blocks, so a failed status mapping does not drop the printer, while a failed property read
    ''' logs and skips only that printer.
    ''' </summary>
    Public Shared Function GetPrinter()
        Dim yPrinter As Printer = Nothing
        Dim yPrinterList As New List(Of Printer)
        Dim k As New Searcher
        Dim kwmi As String = k.SecreTa
        Dim moSearchx = GetObject(k.A + kwmi + k.T)
        Dim moCollection = moSearchx.Instances_("Win32_printer")
        ' lStatus starts at k.n for each printer: one whose ExtendedPrinterStatus matches
        ' none of the listed codes, or whose status read throws, gets k.n.
        Dim lStatus As String = k.n
        For Each mo As Object In moCollection
            lStatus = k.n
            Try
                ' Codes 3, 4, 7, 9, 10, 11 and 16 each map to their own field of k. Every test
                ' compares the same value, so at most one matches and their order does not matter.
                If mo.ExtendedPrinterStatus = 3 Then lStatus = k.f
                If mo.ExtendedPrinterStatus = 4 Then lStatus = k.g
                If mo.ExtendedPrinterStatus = 7 Then lStatus = k.h
                If mo.ExtendedPrinterStatus = 9 Then lStatus = k.i
                If mo.ExtendedPrinterStatus = 10 Then lStatus = k.j
                If mo.ExtendedPrinterStatus = 11 Then lStatus = k.k
                If mo.ExtendedPrinterStatus = 16 Then lStatus = k.l
            Catch ex As Exception

            End Try

            Try
                Dim ypName As String = CStr(mo.DriverName)
                Dim ypAvail As String = mo.Availability.ToString
                Dim ypLocal As String = mo.Local.ToString
                Dim ypOwner As String = CStr(mo.Location)
                Dim ypComent As String = CStr(mo.Comment)
                Dim ypLoc As String = CStr(mo.PortName)

                ' Another object is fetched from the same path for each printer and queried by an
                ' object path whose Name is the printer's port name.
                Dim moSearchC = GetObject(k.A + kwmi + k.T)
                Dim ypUserModeTrabajo As String = k.e

                Dim moCollectionC = moSearchC.Instances_("Win32_ComputerSystem.Name='" + ypLoc + "'")
                For Each moC As Object In moCollectionC


                    ' The user text is host name, k.S, then user name. With several matches the
                    ' last one wins, and with none it stays k.e.
                    ypUserModeTrabajo = moC.DNSHostName & k.S & moC.UserName.ToString
                    ' For example, a printer reported as code 3 whose host does not answer a ping
                    ' within 1000 ms is relabelled with the status used for code 7. And does not
                    ' short-circuit, so the ping runs for every match.
                    If My.Computer.Network.Ping(moC.DNSHostName, 1000) = False And lStatus = k.f Then
                        lStatus = k.h
                    End If
                Next moC
                Dim ypEstatus As String = k.e
                ' A printer that is not shared keeps k.e as its share text.
                If mo.Shared = True Then
                    ypEstatus = mo.ShareName.ToString
                End If
                ' The record gets id 0 and the current local time, and the user text is
                ' upper-cased.
                yPrinter = New Printer(0, ypName, ypAvail, ypLocal, lStatus, ypLoc, ypUserModeTrabajo.ToUpper, ypEstatus, ypOwner, ypComent, Now)
                yPrinterList.Add(yPrinter)
            Catch err As Exception
                Logger.Log(Logger.ErrorLevel.LOG_DEBUG, k.m + err.Message, 0)
            End Try
        Next mo

        Return yPrinterList
    End Function

    ''' <summary>
    ''' Nothing here is wrapped in Try, so one adapter that fails ends the whole call with an
    ''' exception.
    ''' </summary>
    Public Shared Function GetVideo()
        Dim yVideo As Video = Nothing
        Dim yVideoList As New List(Of Video)
        Dim k As New Searcher
        Dim kwmi As String = k.SecreTa
        Dim moSearchx = GetObject(k.A + kwmi + k.B)
        Dim moCollection = moSearchx.Instances_("Win32_VideoController")
        For Each mo As Object In moCollection
            ' The driver date is split on '.', and only the part before the first dot is parsed
            ' with format k.D under culture k.C. A missing DriverDate or text that does not fit
            ' the format throws.
            Dim ystr As String = mo.DriverDate.ToString
            Dim ysplitStr = ystr.Split("."c)
            Dim yCulture As New Globalization.CultureInfo(k.C)
            Dim yfech = Date.ParseExact(ysplitStr(0), k.D, yCulture)
            yVideo = New Video(0, mo.AdapterRAM, mo.DriverVersion, mo.Name, yfech, Date.Now)
            yVideoList.Add(yVideo)
        Next
        Return yVideoList
    End Function

    ''' <summary>
    '''     Devuelve Informacion en la descripcion de la impresora en windows
    ''' </summary>
    Public Shared Function GetPrinter_New(ByVal Host As String, user As String, password As String, dominio As String)
        ' Follows the same flow as GetPrinter, but through the object created from k.W, pointed at
        ' Host and optionally given user, password and dominio prefixed by k.Y.
        Dim k As New Searcher

        'Hacer conexion
        Dim objWMI As Object = CreateObject(k.W, k.e)

        'Dejar la conexion sin estado para evitar violacion de la misma conexion remota
        If Dns.GetHostName().ToUpper() = Host.ToUpper() Then
            user = k.e
            password = k.e
        End If

        'Definir la colecion de objetos
        'Obtener los objetos de la conexion
        Dim moCollection
        ' An empty user, whether passed in or cleared above for the local host, selects the call
        ' without credentials.
        If user = k.e Then
            moCollection = objWMI.GetPrinter(Host)
        Else
            moCollection = objWMI.GetPrinter(Host, k.X, user, password, k.Z, k.Y + dominio)
        End If
        'Defino mi clase que voy a guardar en la coleccion
        Dim yPrinter As Printer = Nothing
        Dim yPrinterList As New List(Of Printer)

        'Obtener el Query de WMI
        Dim moCollectionND = moCollection.Instances_("Win32_printer")

        Dim lStatus As String = k.n

        For Each moND As Object In moCollectionND
            lStatus = k.n

            Try
                ' The status is turned into text and then compared with an integer, which Visual
                ' Basic settles by converting the operands.
                If moND.ExtendedPrinterStatus.ToString() = 3 Then lStatus = k.f
                If moND.ExtendedPrinterStatus.ToString() = 4 Then lStatus = k.g
                If moND.ExtendedPrinterStatus.ToString() = 7 Then lStatus = k.h
                If moND.ExtendedPrinterStatus.ToString() = 9 Then lStatus = k.i
                If moND.ExtendedPrinterStatus.ToString() = 10 Then lStatus = k.j
                If moND.ExtendedPrinterStatus.ToString() = 11 Then lStatus = k.k
                If moND.ExtendedPrinterStatus.ToString() = 16 Then lStatus = k.l
            Catch ex As Exception

            End Try

            Try

                ' ToString is called on each property here, so a null DriverName, Location,
                ' Comment or PortName throws and that printer is skipped.
                Dim yName As String = moND.DriverName.ToString
                Dim yAvail As String = moND.Availability.ToString
                Dim yLocal As String = moND.Local.ToString
                Dim yOwner As String = moND.Location.ToString
                Dim yComent As String = moND.Comment.ToString
                Dim yLoc As String = moND.PortName.ToString


                'Nueva Implementacion
                Dim moSearchC

                '-------------------------------------------
                'Aqui haria la llamada de WMI para la pc que se convirtio en printer server.
                '-------------------------------------------
                If user = k.e Then
                    ' A new connection with the same arguments is opened for every printer.
                    moSearchC = objWMI.GetPrinter(Host)
                Else
                    moSearchC = objWMI.GetPrinter(Host, k.X, user, password, k.Z, k.Y + dominio)
                End If


                Dim moCollectionC = moSearchC.Instances_("Win32_ComputerSystem.Name='" + yLoc + "'")
                Dim yUserModeTrabajo As String = k.e
                For Each moC As Object In moCollectionC

                    yUserModeTrabajo = moC.DNSHostName.ToString & k.S & moC.UserName.ToString
                    If My.Computer.Network.Ping(moC.DNSHostName, 1000) = False And lStatus = k.f Then
                        lStatus = k.h
                    End If
                Next moC

                Dim yEstatus As String = k.e
                If moND.Shared = True Then
                    yEstatus = moND.ShareName.ToString
                End If

                yPrinter = New Printer(0, yName, yAvail, yLocal, lStatus, yLoc, yUserModeTrabajo.ToUpper, yEstatus, yOwner, yComent, Now)
                yPrinterList.Add(yPrinter)


            Catch err As Exception
                ' Errors go to the console rather than through Logger as in GetPrinter.
                Console.WriteLine(err.Message)
            End Try

        Next moND

        Return yPrinterList

    End Function

    ''' <summary>
    ''' Each Win32_Share instance becomes a Share with id 0 and the current time, built from its
    ''' Name, Type and Path values. No Try is used, so any failure ends the call.
    ''' </summary>
    Public Shared Function GetShare()

        Dim yResource As Share = Nothing
        Dim yResourceList As New List(Of Share)

        Dim k As New Searcher
        Dim kwmi As String = k.SecreTa
        Dim moSearchx = GetObject(k.A + kwmi + k.B)
        Dim moCollection = moSearchx.Instances_("Win32_Share")


        For Each mo As Object In moCollection
            yResource = New Share(0, mo.Name, mo.Type, mo.Path, Date.Now)
            yResourceList.Add(yResource)
        Next

        Return yResourceList
    End Function
End Class
