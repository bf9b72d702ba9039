''' <summary>
''' Log of the three programs. SetLogLevel takes the config ErrorLevel (a level name or its number);
''' a message is written when its level is at most that level (smaller = more severe).
''' SetTypeLog takes the config RegistryLog: when true the messages go to the system event log,
''' otherwise to log.txt beside the program. Every message is also written to the console.
''' </summary>
Public Class Logger

    Public Enum ErrorLevel
        CRITICAL = 0
        LOG_CRIT = 1
        LOG_ERR = 2
        MEDIUM = 3
        LOG_WARNING = 4
        LOW = 5
        Success = 6
        INFORMATION = 7
        LOG_INFO = 8
        LOG_DEBUG = 9
    End Enum

    Private Shared level_ As ErrorLevel = ErrorLevel.LOG_INFO
    Private Shared registry_ As Boolean = False
    Private Shared ReadOnly lock_ As New Object

    Public Shared Sub SetLogLevel(level)
        Dim parsed As ErrorLevel
        If IsNumeric(level) Then
            level_ = CType(CInt(level), ErrorLevel)
        ElseIf [Enum].TryParse(CStr(level), True, parsed) Then
            level_ = parsed
        End If
    End Sub

    Public Shared Sub SetTypeLog(registryLog)
        Dim value As Boolean
        If IsNumeric(registryLog) Then
            registry_ = CInt(registryLog) <> 0
        ElseIf Boolean.TryParse(CStr(registryLog), value) Then
            registry_ = value
        End If
    End Sub

    Public Shared Sub Log(level As ErrorLevel, message As String, Optional id As Integer = 0)
        If level > level_ Then Return
        Dim line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss} [{1}] {2}{3}", Now, level, If(id <> 0, id & " ", ""), message)
        SyncLock lock_
            Console.WriteLine(line)
            If registry_ Then
                Try
                    Dim type As EventLogEntryType = EventLogEntryType.Information
                    If level <= ErrorLevel.LOG_ERR Then
                        type = EventLogEntryType.Error
                    ElseIf level <= ErrorLevel.LOG_WARNING Then
                        type = EventLogEntryType.Warning
                    End If
                    EventLog.WriteEntry(AppDomain.CurrentDomain.FriendlyName, message, type, id)
                    Return
                Catch ex As Exception
                End Try
            End If
            Try
                IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log.txt"), line & Environment.NewLine)
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

End Class
