''' <summary>
''' Runs a software's uninstall command (as GetUninstallString prepared it: silent unless
''' interactive) on the given computer: locally through the command shell, on another computer
''' through WMI Win32_Process.Create.
''' </summary>
Public Class Uninstall

    Public Sub New(uninstallString, interactive, computerName)
        Dim command As String = CStr(uninstallString)
        Dim host As String = CStr(computerName)
        If String.IsNullOrEmpty(host) OrElse host = "." OrElse host.Equals("localhost", StringComparison.OrdinalIgnoreCase) OrElse host.Equals(Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then
            Dim info As New ProcessStartInfo()
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                info.FileName = "cmd.exe"
                info.Arguments = "/c " & command
            Else
                info.FileName = "/bin/sh"
                info.Arguments = "-c """ & command.Replace("""", "\""") & """"
            End If
            info.UseShellExecute = False
            info.CreateNoWindow = Not CBool(interactive)
            Process.Start(info)
        Else
            Dim process As New System.Management.ManagementClass("\\" & host & "\root\cimv2:Win32_Process")
            process.InvokeMethod("Create", New Object() {command})
        End If
    End Sub

End Class
