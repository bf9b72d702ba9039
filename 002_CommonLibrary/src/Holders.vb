' String holders used by the Database partial class. Values follow the store's schema
' (table and column names of the SQLite store).

''' <summary>Reader keys of Database.GetStartup (table Startup).</summary>
Public Class HD_Startup
    Public Shared ReadOnly Property ID As String = "Id"
    Public Shared ReadOnly Property COMMAND As String = "Command"
    Public Shared ReadOnly Property LOCATION As String = "Location"
    Public Shared ReadOnly Property USER As String = "User"
    Public Shared ReadOnly Property TIMESTAMP As String = "DatePc"
End Class

''' <summary>Reader keys of Database.GetPrinter (table COMPUTER_DEVICE_PRINTER).</summary>
Public Class HD_Printer
    Public Shared ReadOnly Property ID As String = "Id"
    Public Shared ReadOnly Property DEVICE_ID As String = "Id_Computer"
    Public Shared ReadOnly Property PRINTER_HOST As String = "Network"
    Public Shared ReadOnly Property PRINTER_URL As String = "Port"
    Public Shared ReadOnly Property USER_NAME As String = "SharedName"
    Public Shared ReadOnly Property PRINTER_NAME As String = "Name"
    Public Shared ReadOnly Property PRINTER_DATAFLOW As String = "Status"
    Public Shared ReadOnly Property PRINTER_SERIE As String = "DriverVersion"
    Public Shared ReadOnly Property PRINTER_EVENT_LOG As String = "Description"
    Public Shared ReadOnly Property PRINTER_CONFIGS As String = "Default"
    Public Shared ReadOnly Property PRINTER_TIMESTAMP As String = "DatePc"
End Class

''' <summary>Reader keys of Database.GetServiceDetection (table COMPUTER_SERVICE).</summary>
Public Class HD_Service
    Public Shared ReadOnly Property SERVICE_NAME As String = "Name"
    Public Shared ReadOnly Property COMMAND As String = "Caption"
    Public Shared ReadOnly Property LOCATION As String = "StartMode"
    Public Shared ReadOnly Property TIMESTAMP As String = "DatePc"
End Class

''' <summary>Reader key of Database.GetSoftwareDetection (table Software).</summary>
Public Class HD_DataSoftwares
    Public Shared ReadOnly Property SOFTWARES_NAME As String = "Name"
End Class

''' <summary>Reader keys of Database.GetAlert (table Alert).</summary>
Public Class HD_Alert
    Public Shared ReadOnly Property ALERT_ID As String = "Id"
    Public Shared ReadOnly Property SERVICE_NAME As String = "ObjectTM"
    Public Shared ReadOnly Property ELEMNT_NAME As String = "Name"
    Public Shared ReadOnly Property SEVERITE As String = "Recurrence"
    Public Shared ReadOnly Property MODULE_ALERT As String = "Concatenation"
    Public Shared ReadOnly Property CAPTION As String = "Email"
    Public Shared ReadOnly Property TIMESTAMP As String = "Date"
    Public Shared ReadOnly Property MESSAGE As String = "Query"
    Public Shared ReadOnly Property HISTORIQUE As String = "Recover"
End Class

''' <summary>Reader keys of Database.GetSyslog / GetSyslogHost (table Syslog).</summary>
Public Class HD_SYSLOG
    Public Shared ReadOnly Property HOST As String = "Host"
    Public Shared ReadOnly Property SEVERITY As String = "Severity"
    Public Shared ReadOnly Property FACILITY As String = "Facility"
    Public Shared ReadOnly Property MESSAGE As String = "Message"
    Public Shared ReadOnly Property IDENTIFIER As String = "Identifier"
    Public Shared ReadOnly Property [DATE] As String = "Date"
End Class

''' <summary>Reader keys of Database.GetSyslogConfig (table SyslogConfig).</summary>
Public Class HD_SYSLOGCONFIGLINE
    Public Shared ReadOnly Property ID As String = "Id"
    Public Shared ReadOnly Property REGEX As String = "RegEx"
    Public Shared ReadOnly Property DEFAULT_severity As String = "DefaultSeverity"
    Public Shared ReadOnly Property STATUS As String = "Enabled"
    Public Shared ReadOnly Property COLUMNHEADERS As String = "Columns"
    Public Shared ReadOnly Property TIMESTAMP As String = "Date"
    Public Shared ReadOnly Property INFOS As String = "Description"
    Public Shared ReadOnly Property MATCHGROUP As String = "IdGroup"
End Class

''' <summary>
''' Parameter names that Database.TabVarAndSoftware (AddSoftware, AddSoftware_PC) passes to AlreadyExist;
''' PrimaryCow holds the WHERE conditions that use them.
''' </summary>
Public Class RowsNameTable
    Public Class Software
        Public Shared ReadOnly Property Id_Software As String = "Id_Software"
        Public Shared ReadOnly Property NomeSoftware As String = "NomeSoftware"
        Public Shared ReadOnly Property VersioneSoftware As String = "VersioneSoftware"
        Public Shared ReadOnly Property Vendor As String = "Vendor"
    End Class

    Public Class SoftwarePc
        Public Shared ReadOnly Property Id_Software As String = "Id_Software"
        Public Shared ReadOnly Property Id_Computer As String = "Id_Computer"
        Public Shared ReadOnly Property [Date] As String = "Date"
    End Class
End Class

''' <summary>WHERE conditions of AlreadyExist for the tables Software and SoftwarePc (Database.TabVarAndSoftware).</summary>
Public Class PrimaryCow
    Public Shared ReadOnly Property Software As String = "Name = @NomeSoftware AND Version = @VersioneSoftware AND Vendor = @Vendor"
    Public Shared ReadOnly Property SoftwarePc As String = "Id_Software = @Id_Software AND Id_Computer = @Id_Computer AND Date = @Date"
End Class

''' <summary>Names used by Database.Devices GetDataChart / GetDataChart_Process (view machine).</summary>
Public Class Parameters
    Public Class BDD
        ' SQLite datetime() text
        Public Shared ReadOnly Property Format As String = "yyyy-MM-dd HH:mm:ss"
    End Class

    Public Class Oid
        Public Class Machine
            Public Shared ReadOnly Property TABLE As String = "machine"
            Public Shared ReadOnly Property PROCESS As String = "Processus"
            Public Shared ReadOnly Property Accueil_date As String = "Date"
        End Class
    End Class
End Class

''' <summary>Value stored by Database.SoftwareStatus CheckStatusSoftwareT for each flagged pair; GetChangesT counts a pair when it equals ur.ux.kO.</summary>
Public Class GT
    Public Shared ReadOnly Property tr_SoftwareVersionLikeLicense As String = "1"
End Class

''' <summary>Common values of Database.CredentialsAndVersion.</summary>
Public Class dictin_common
    Public Shared ReadOnly Property A As String = ""
    Public Shared ReadOnly Property DB As String = " >>> "
End Class

Public Class dictin_source
    Public Shared ReadOnly Property Dot As String = "."
End Class

Namespace My.Resources
    ''' <summary>Queries of Database.SoftwareStatus (ProcessX, ProcessXPCT, GetLatestVersionInstalled(T)).</summary>
    Public Class QueryString
        ' Ids of every software (all versions) with the given name; parameter @name1.
        Public Shared ReadOnly Property GetIdbyName As String =
            "SELECT Id AS id FROM Software WHERE Name = @name1"

        ' Ids of the software with the given name installed on one computer; @name1, @id_computer.
        Public Shared ReadOnly Property GetIdbyNamePCT As String =
            "SELECT DISTINCT s.Id AS id FROM Software s INNER JOIN SoftwarePc sp ON sp.Id_Software = s.Id" &
            " WHERE s.Name = @name1 AND sp.Id_Computer = @id_computer"

        ' Version of the named software last recorded on the computer; @name1 (software name), @idComputer.
        Public Shared ReadOnly Property GetLastVersionByComputerId As String =
            "SELECT s.Version FROM Software s INNER JOIN SoftwarePc sp ON sp.Id_Software = s.Id" &
            " WHERE s.Name = @name1 AND sp.Id_Computer = @idComputer AND sp.Date =" &
            " (SELECT MAX(sp2.Date) FROM SoftwarePc sp2 INNER JOIN Software s2 ON s2.Id = sp2.Id_Software" &
            " WHERE s2.Name = @name1 AND sp2.Id_Computer = @idComputer)"

        ' Version last recorded on the computer of the software named like the given id; @idSoftware, @idComputer.
        Public Shared ReadOnly Property GetLastVersionById As String =
            "SELECT s.Version FROM Software s INNER JOIN SoftwarePc sp ON sp.Id_Software = s.Id" &
            " WHERE s.Name = (SELECT Name FROM Software WHERE Id = @idSoftware) AND sp.Id_Computer = @idComputer AND sp.Date =" &
            " (SELECT MAX(sp2.Date) FROM SoftwarePc sp2 INNER JOIN Software s2 ON s2.Id = sp2.Id_Software" &
            " WHERE s2.Name = (SELECT Name FROM Software WHERE Id = @idSoftware) AND sp2.Id_Computer = @idComputer)"
    End Class
End Namespace
