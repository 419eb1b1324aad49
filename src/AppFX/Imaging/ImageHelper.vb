Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace AppFX.Imaging
''' <summary>
''' Immagini e PDF con PDFsharp e System.Drawing; le pagine PDF le disegna pdftoppm (poppler-utils).
''' </summary>
Public Class ImageHelper

    ''' <summary>
    ''' Formato delle immagini create da PdfToImages_GdPicture
    ''' </summary>
    Public Enum EnFormatoImmagine
        Gif
        Jpeg
        Bmp
        Png
        Tiff
        Wmf
        Tiff_BiancoNero_Compresso
    End Enum

    ''' <summary>
    ''' Crea un nuovo PDF con una pagina per immagine, grande quanto l'immagine.
    ''' </summary>
    Public Shared Sub ImagesToPDF(imagesPath() As String, pdfPath As String)
        Using document As New PdfSharp.Pdf.PdfDocument
            For Each imagePath As String In imagesPath
                Using image As PdfSharp.Drawing.XImage = LoadXImage(imagePath)
                    Dim page As PdfSharp.Pdf.PdfPage = document.AddPage
                    page.Width = PdfSharp.Drawing.XUnit.FromPoint(image.PointWidth)
                    page.Height = PdfSharp.Drawing.XUnit.FromPoint(image.PointHeight)
                    Using gfx As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(page)
                        gfx.DrawImage(image, 0, 0, page.Width.Point, page.Height.Point)
                    End Using
                End Using
            Next
            document.Save(pdfPath)
        End Using
    End Sub

    ''' <summary>
    ''' L'immagine (o il PDF) del file per PDFsharp. Un'immagine a tavolozza o senza risoluzione passa
    ''' a colori veri attraverso un PNG, quindi a 96 dpi: libgdiplus la legge a 0 dpi e PDFsharp non
    ''' disegna le bitmap indicizzate.
    ''' </summary>
    Public Shared Function LoadXImage(imagePath As String) As PdfSharp.Drawing.XImage
        If PdfSharp.Pdf.IO.PdfReader.TestPdfFile(imagePath) = 0 Then
            Using bmp As New Bitmap(imagePath)
                If bmp.HorizontalResolution = 0 OrElse bmp.VerticalResolution = 0 OrElse (bmp.PixelFormat And PixelFormat.Indexed) <> 0 Then
                    Dim stream As New MemoryStream
                    Using trueColour As New Bitmap(bmp)
                        trueColour.Save(stream, ImageFormat.Png)
                    End Using
                    Return PdfSharp.Drawing.XImage.FromStream(stream)
                End If
            End Using
        End If
        Return PdfSharp.Drawing.XImage.FromFile(imagePath)
    End Function

    ''' <summary>
    ''' Unisce i PDF nell'ordine dato in un nuovo file.
    ''' </summary>
    Public Shared Sub ConcatenaPdf(pdfsPath() As String, pdfPath As String)
        Using document As New PdfSharp.Pdf.PdfDocument
            For Each pdfFile As String In pdfsPath
                Using source As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(pdfFile, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
                    For Each page As PdfSharp.Pdf.PdfPage In source.Pages
                        document.AddPage(page)
                    Next
                End Using
            Next
            document.Save(pdfPath)
        End Using
    End Sub

    ''' <summary>
    ''' Salva ogni pagina del PDF come immagine alla risoluzione data, girata di 90 gradi nel senso dato
    ''' quando non ha l'orientamento chiesto (Originale: quello della prima pagina).
    ''' Restituisce i file creati in una cartella temporanea, in ordine di pagina.
    ''' </summary>
    Public Shared Function PdfToImages_GdPicture(pdfPath As String, orientamento As Enums.EnOrientamento, formato As EnFormatoImmagine,
                                                 DPI As Single, sensoRotazione As Enums.EnSensoRotazione) As IList(Of String)
        Dim folder As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        Directory.CreateDirectory(folder)
        Dim psi As New ProcessStartInfo("pdftoppm", String.Format("-r {0} -png ""{1}"" ""{2}""",
                                        DPI.ToString(Globalization.CultureInfo.InvariantCulture), pdfPath, Path.Combine(folder, "page")))
        psi.UseShellExecute = False
        psi.RedirectStandardError = True
        Using renderer As Process = Process.Start(psi)
            Dim errore As String = renderer.StandardError.ReadToEnd
            renderer.WaitForExit()
            If renderer.ExitCode <> 0 Then Throw New ApplicationException("pdftoppm: " & errore)
        End Using

        ' pdftoppm numbers the pages with as many digits as the last one needs, so they sort as text.
        Dim pages() As String = Directory.GetFiles(folder, "page-*.png")
        Array.Sort(pages, StringComparer.Ordinal)
        Dim result As New List(Of String)
        Dim verticale As Boolean
        For cnt As Integer = 0 To pages.Length - 1
            Using bmp As New Bitmap(pages(cnt))
                If cnt = 0 Then
                    verticale = orientamento = Enums.EnOrientamento.Verticale OrElse
                        (orientamento = Enums.EnOrientamento.Originale AndAlso bmp.Width < bmp.Height)
                End If
                If (bmp.Width < bmp.Height) <> verticale Then
                    bmp.RotateFlip(If(sensoRotazione = Enums.EnSensoRotazione.SensoOrario, RotateFlipType.Rotate90FlipNone, RotateFlipType.Rotate270FlipNone))
                End If
                bmp.SetResolution(DPI, DPI)
                result.Add(SaveImage(bmp, Path.Combine(folder, "image-" & (cnt + 1).ToString), formato))
            End Using
            File.Delete(pages(cnt))
        Next
        Return result
    End Function

    Private Shared Function SaveImage(bmp As Bitmap, fileName As String, formato As EnFormatoImmagine) As String
        Dim formats() As ImageFormat = {ImageFormat.Gif, ImageFormat.Jpeg, ImageFormat.Bmp, ImageFormat.Png, ImageFormat.Tiff, ImageFormat.Wmf, ImageFormat.Tiff}
        Dim extensions() As String = {".gif", ".jpg", ".bmp", ".png", ".tif", ".wmf", ".tif"}
        fileName &= extensions(formato)
        If formato = EnFormatoImmagine.Tiff_BiancoNero_Compresso Then
            Dim parameters As New EncoderParameters(1)
            parameters.Param(0) = New EncoderParameter(Encoder.Compression, CLng(EncoderValue.CompressionCCITT4))
            bmp.Save(fileName, Array.Find(ImageCodecInfo.GetImageEncoders, Function(codec) codec.FormatID = ImageFormat.Tiff.Guid), parameters)
        Else
            bmp.Save(fileName, formats(formato))
        End If
        Return fileName
    End Function
End Class

''' <summary>
''' Registrazione della licenza GdPicture.
''' </summary>
Public Class GdPictureHelper
    Public Shared Sub RegisterKey()
        ' GdPicture is not in this build and it has no key here: nothing is registered.
    End Sub
End Class
End Namespace
