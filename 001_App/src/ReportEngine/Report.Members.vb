Imports CommonLibrary.ITAssetTool.DataType

Namespace ReportEngine
    ''' <summary>
    ''' The members that Report reads and Report.vb does not declare. A caller fills
    ''' the fields it needs on a Report instance and then calls one of the docToPDF_* methods:
    ''' the Populated* collections hold the rows a report lists (DataType objects as Database's
    ''' Get* calls return them, arrays or lists), and the String fields hold the filter text that
    ''' the report prints in its header, or the schedule and recipient for the print report.
    ''' </summary>
    Partial Public Class Report
        ''' <summary>Schedule whose filter elabora_report applies; empty for none.</summary>
        Public ID_Schedule As String = ""
        ''' <summary>Recipient of a scheduled print report; when set, elabora_report makes dashboard rows for both new and removed installs.</summary>
        Public destinatario As String = ""
        ''' <summary>Filter text shown in the header of docToPDF_Process.</summary>
        Public process_filter As String = ""
        ''' <summary>Computer filter text shown in the header of docToPDF_PrintReport.</summary>
        Public ReportPCsoftware As String = ""
        ''' <summary>Software filter text shown in the header of docToPDF_PrintReport.</summary>
        Public Reportsoftware As String = ""
        ''' <summary>Filter text shown in the header of docToPDF_Software.</summary>
        Public software As String = ""
        ''' <summary>Filter text shown in the header of docToPDF_Computer.</summary>
        Public computer As String = ""
        ''' <summary>Filter text shown in the header of docToPDF_OS.</summary>
        Public os As String = ""
        ''' <summary>Filter text shown in the header of docToPDF_User.</summary>
        Public user As String = ""

        ''' <summary>Rows of DocToPDF_Audit (Database.GetEvento).</summary>
        Public PopulatedAudit As IEnumerable(Of Evento) = New List(Of Evento)
        ''' <summary>Rows of docToPDF_Computer (Database.GetComputer).</summary>
        Public PopulatedComputers As IEnumerable(Of Computer) = New List(Of Computer)
        ''' <summary>Rows of docToPDF_OS (Database.GetOs).</summary>
        Public PopulatedOS As IEnumerable(Of IATOperatingSystem) = New List(Of IATOperatingSystem)
        ''' <summary>Rows of docToPDF_Process (Database.GetProcess).</summary>
        Public PopulatedProcess As IEnumerable(Of IATProcess) = New List(Of IATProcess)
        ''' <summary>Entries of docToPDF_RepSAM (Database.GetSAM).</summary>
        Public PopulatedSAM As IEnumerable(Of SAM) = New List(Of SAM)
        ''' <summary>Rows of docToPDF_Software (Database.GetSoftware).</summary>
        Public PopulatedSoftwares As IEnumerable(Of Software) = New List(Of Software)
        ''' <summary>Rows of docToPDF_User (Database.GetUser).</summary>
        Public PopulatedUsers As IEnumerable(Of IATUser) = New List(Of IATUser)

        ''' <summary>
        ''' PDFsharp finds no fonts by itself off Windows; the resolver is set once, before any
        ''' Report renders.
        ''' </summary>
        Shared Sub New()
            If Environment.OSVersion.Platform = PlatformID.Unix AndAlso PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then
                PdfSharp.Fonts.GlobalFontSettings.FontResolver = New FontResolver
            End If
        End Sub

        ''' <summary>Number of running processes with this name.</summary>
        Function ProcessCount(name As String) As Integer
            Return System.Diagnostics.Process.GetProcessesByName(name).Length
        End Function
    End Class
End Namespace
