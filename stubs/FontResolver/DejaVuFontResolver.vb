''' <summary>
''' STAND-IN for Windows' fonts: PDFsharp 1.50 reads font data through Windows GDI, which Mono lacks.
''' This IFontResolver serves the machine's TrueType fonts (Debian fonts-dejavu-core) instead:
''' every family asked for is drawn with DejaVu Sans, bold with DejaVu Sans Bold. Set it as
''' PdfSharp.Fonts.GlobalFontSettings.FontResolver before drawing text.
''' </summary>
Public Class DejaVuFontResolver
    Implements PdfSharp.Fonts.IFontResolver

    Public Shared FontFolder As String = "/usr/share/fonts/truetype/dejavu"

    Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
        Return New PdfSharp.Fonts.FontResolverInfo(If(isBold, "DejaVuSans-Bold", "DejaVuSans"))
    End Function

    Public Function GetFont(faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
        Return System.IO.File.ReadAllBytes(System.IO.Path.Combine(FontFolder, faceName & ".ttf"))
    End Function
End Class
