Namespace ReportEngine
    ''' <summary>
    ''' Serves the faces MigraDoc asks for (Arial, Courier New, Times New Roman, any style) from
    ''' Debian's fonts-liberation files; every other family gets Liberation Sans.
    ''' </summary>
    Public Class FontResolver
        Implements PdfSharp.Fonts.IFontResolver

        Const Folder As String = "/usr/share/fonts/truetype/liberation/"

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
            Dim face = "LiberationSans"
            Select Case familyName.ToLowerInvariant()
                Case "courier new", "courier"
                    face = "LiberationMono"
                Case "times new roman", "times"
                    face = "LiberationSerif"
            End Select
            Dim style = If(bold, If(italic, "BoldItalic", "Bold"), If(italic, "Italic", "Regular"))
            Return New PdfSharp.Fonts.FontResolverInfo(face & "-" & style)
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
            Return System.IO.File.ReadAllBytes(Folder & faceName & ".ttf")
        End Function
    End Class
End Namespace
