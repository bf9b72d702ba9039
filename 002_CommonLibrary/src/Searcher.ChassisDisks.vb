Imports System.Management
Imports System.Net
Imports System.Runtime.InteropServices
Imports CommonLibrary.ITAssetTool.DataType
Imports System.Data.SQLite
Imports System.DirectoryServices

Partial Public Class Searcher
    Implements IDisposable

    ''' <summary>
    ''' Returns True as soon as any object from query ur.ux.BK on the Wmi connection lists among its
    ''' ChassisTypes a portable code (8 portable, 9 laptop, 10 notebook, 14 sub notebook), and False
    ''' otherwise. A failure while connecting or querying is not caught and reaches the caller. An
    ''' error while reading one object's ChassisTypes is swallowed and the loop moves on.
    ''' </summary>
    Public Shared Function GetNotebook_new(Host As String, user As String, password As String, dominio As String)
        Dim key As String
        Dim services As Object
        Dim locator = CreateObject(ur.ux.D)
        ' Host names are compared after upper-casing, so "pc01" and "PC01" both count as the local
        ' machine. For that machine the supplied user and password are overwritten, so the next
        ' check takes the credential-less Wmi(Host) call.
        If Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = ur.ux.A
            password = ur.ux.A
        End If
        If user = ur.ux.A Then
            services = locator.Wmi(Host)
        Else
            services = locator.Wmi(Host, ur.ux.E_1, user, password, ur.ux.e, ur.ux.F & dominio)
        End If

        key = ur.ux.f_2
        Dim registry = GetObject(ur.ux.G & key & ur.ux.g_2)
        Dim valores = services.ExecQuery(ur.ux.BK)
        For Each tabla In valores
            Try
                For Each chassis In tabla.ChassisTypes
                    If chassis = 8 Or chassis = 9 Or chassis = 10 Or chassis = 14 Then Return True
                Next
            Catch ex As Exception
            End Try
        Next
        Return False

    End Function
    ''' <summary>
    ''' Queries the local machine for physical drives. The first query turns sizes into gigabytes
    ''' rounded to two places, e.g. 500107862016 / 1024 / 1024 / 1024 = 465.76, which is passed to
    ''' PhysicalDisk as the string "465.76".
    ''' </summary>
    Public Shared Function GetDiskPhysical()
        Dim locator = CreateObject(ur.ux.D)
        Dim disk As PhysicalDisk = Nothing
        Dim disks As New List(Of PhysicalDisk)
        Try
            Dim key As String
            Dim item As Object
            key = ur.ux.f_2
            Dim valores = GetObject(ur.ux.G & key & ur.ux.Bn).ExecQuery(ur.ux.BO)
            For Each item In valores
                disk = New PhysicalDisk(0,
                                item.SerialNumber,
                                item.FirmwareRevision,
                                item.InterfaceType,
                                item.Model,
                                item.MediaType,
                                Math.Round(item.Size / 1024 / 1024 / 1024, 2).ToString, Date.Now)

                ' Only drives with a positive Size are kept, so entries reporting zero are
                ' dropped.
                If disk.Size > 0 Then
                    disks.Add(disk)
                End If
            Next
            Return disks
        Catch ex As Exception
            Try
                ' The fallback lists the drives again, so those the first query added are dropped.
                disks.Clear()
                Dim key As String
                Dim item As Object
                key = ur.ux.f_2
                Dim valores = GetObject(ur.ux.G & key & ur.ux.Br).ExecQuery(ur.ux.BS)
                For Each item In valores
                    disk = New PhysicalDisk(0,
                                    item.SerialNumber,
                                    item.FirmwareRevision,
                                    item.InterfaceType,
                                    item.Model,
                                    item.MediaType,
                                    Math.Round(item.Size / 1024 / 1024 / 1024, 2).ToString, Date.Now)
                    If disk.Size > 0 Then
                        disks.Add(disk)
                    End If
                Next
                Return disks
            Catch ex2 As Exception
                Return disks
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Lists local volumes. Unlike the physical-drive methods there is no Try, so a query failure
    ''' propagates. Size is handed to Disk as reported, without unit conversion.
    ''' </summary>
    Public Shared Function GetDisk()
        Dim disk As Disk = Nothing
        Dim disks As New List(Of Disk)
        Dim key = ur.ux.f_2
        Dim valores = GetObject(ur.ux.G & key & ur.ux.g_2).ExecQuery(ur.ux.Bt)
        For Each item In valores
            disk = New Disk(0,
                            item.VolumeSerialNumber,
                            item.Size,
                            item.FileSystem,
                            Date.Now)

            If disk.Size > 0 Then
                disks.Add(disk)
            End If
        Next
        Return disks
    End Function
    ''' <summary>
    ''' Follows the same two-attempt fallback as GetDiskPhysical but works for any host. The local
    ''' machine is queried through GetObject with no credentials, while a remote host gets a Wmi
    ''' connection using the supplied user, password and dominio.
    ''' </summary>
    Public Shared Function GetDiskPhisical_new(Host As String, user As String, password As String, dominio As String)
        Dim locator = CreateObject(ur.ux.D)
        Dim results As Object
        Dim item As Object
        Dim disk As PhysicalDisk = Nothing
        Dim disks As New List(Of PhysicalDisk)

        Try
            ' Local detection here leaves the credentials untouched because the local branch never
            ' uses them.
            If Dns.GetHostName.ToUpper = Host.ToUpper Then
                results = GetObject(ur.ux.BV).ExecQuery(ur.ux.Bv_2)
            Else
                Dim services As Object
                services = locator.Wmi(Host, ur.ux.BW_1, user, password, ur.ux.e, ur.ux.F & dominio)
                results = services.ExecQuery(ur.ux.Bv_2)
            End If

            For Each item In results
                disk = New PhysicalDisk(0,
                                item.SerialNumber,
                                item.FirmwareRevision,
                                item.InterfaceType,
                                item.Model,
                                item.MediaType,
                                Math.Round(item.Size / 1024 / 1024 / 1024, 2).ToString, Date.Now)
                If disk.Size > 0 Then
                    disks.Add(disk)
                End If
            Next
            Return disks

        Catch ex As Exception
            Try
                disks.Clear()
                If Dns.GetHostName.ToUpper = Host.ToUpper Then
                    results = GetObject(ur.ux.BV).ExecQuery(ur.ux.Bw)
                Else
                    Dim services As Object
                    services = locator.Wmi(Host, ur.ux.BX, user, password, ur.ux.e, ur.ux.F & dominio)
                    results = services.ExecQuery(ur.ux.Bw)
                End If

                For Each item In results
                    disk = New PhysicalDisk(0,
                                    item.SerialNumber,
                                    item.FirmwareRevision,
                                    item.InterfaceType,
                                    item.Model,
                                    item.MediaType,
                                    Math.Round(item.Size / 1024 / 1024 / 1024, 2).ToString, Date.Now)
                    If disk.Size > 0 Then
                        disks.Add(disk)
                    End If
                Next
                Return disks

            Catch ex2 As Exception
                Return disks
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Lists volumes for any host. The connection is chosen the same way as in GetNotebook_new, and
    ''' volumes with zero Size are skipped.
    ''' </summary>
    Public Shared Function GetDisk_new(Host As String, user As String, password As String, dominio As String)
        Dim locator = CreateObject(ur.ux.D)
        Dim services As Object
        If Dns.GetHostName.ToUpper = Host.ToUpper Then
            user = ur.ux.A
            password = ur.ux.A
        End If
        If user = ur.ux.A Then
            services = locator.Wmi(Host)
        Else
            services = locator.Wmi(Host, ur.ux.E_1, user, password, ur.ux.e, ur.ux.F & dominio)
        End If

        Dim disk As Disk = Nothing
        Dim disks As New List(Of Disk)
        Dim key As String
        Dim valores As Object
        key = ur.ux.f_2
        Dim registry = GetObject(ur.ux.G & key & ur.ux.g_2)
        valores = services.ExecQuery(ur.ux.Bt)
        For Each item In valores
            disk = New Disk(0,
                            item.VolumeSerialNumber,
                            item.Size,
                            item.FileSystem,
                            Date.Now)

            If disk.Size > 0 Then
                disks.Add(disk)
            End If
        Next
        Return disks
    End Function

    ''' <summary>
    ''' Builds a string by appending Chr of each byte in order and stops at the first zero byte, so
    ''' {65, 66, 0, 67} yields only the characters for 65 and 66. An empty array never enters the
    ''' loop and returns the starting value ur.ux.A.
    ''' </summary>
    Public Shared Function BytesToString(Bytes)
        Dim I As Object
        Dim Res As Object = ur.ux.A
        For I = 0 To UBound(Bytes)
            If CInt(Bytes(I)) = 0 Then Exit For
            Res = Res & Chr(Bytes(I))
        Next
        Return Res
    End Function

End Class
