Imports System.IO
Imports System.Reflection

Namespace PDF
''' <summary>
''' Libreria di funzioni statiche per la manipolazione dei file PDF e MultipagineTIFF
''' </summary>
''' <remarks>
''' <para>Gestisce le seguenti libreria esterne:</para>
''' <para>Debenu</para>
''' <para>GdPicture</para>
''' <para>PDFSharp</para>
''' </remarks>
Public Class PdfLib

    Private Const DEBENU_LICENSEKEY As String = "YOUR_DEBENU_LICENSE_KEY"

    ''' <summary>
    ''' Formato immagini restituite dalla libreria Debenu
    ''' </summary>
    Public Enum EnFormatoImmagine_Debenu
        ''' <summary>
        ''' Bit Mapped Image (bmp) 
        ''' </summary>
        BMP
        ''' <summary>
        ''' Joint Photographic Experts Group (jpg/jpeg)
        ''' </summary>
        JPEG
        ''' <summary>
        ''' Windows Metafile Files (wmf)
        ''' </summary>
        WMF
        ''' <summary>
        ''' Enhanced Metafile Files (emf)
        ''' </summary>
        EMF
        ''' <summary>
        ''' Encapsulated Postscript (eps)
        ''' </summary>
        EPS
        ''' <summary>
        ''' Portable Network Graphic (png)
        ''' </summary>
        PNG
        ''' <summary>
        ''' Graphics Interchange Format (gif)
        ''' </summary>
        GIF
        ''' <summary>
        ''' Tagged Image File Format (tif/tiff) Compressed
        ''' </summary>
        TIFF_LZW
        ''' <summary>
        ''' Enhanced Metafile Files (emf)
        ''' </summary>
        EMF_PIU
        ''' <summary>
        ''' HTML Version 5 (html)
        ''' </summary>
        HTML5
        ''' <summary>
        ''' Tagged Image File Format (tif/tiff) Black and White
        ''' </summary>
        TIFF_G4
    End Enum

    ''' <summary>
    ''' Formato immagini restituite dalla libreria GdPicture
    ''' </summary>
    Public Enum EnFormatoImmagine
        Gif
        Jpeg
        Bmp
        Png
        ''' <summary>
        ''' Tagged Image File Format (tif/tiff)
        ''' </summary>
        Tiff

        Wmf

        ''' <summary>
        ''' Tagged Image File Format (tif/tiff) Black and White Compressed
        ''' </summary>
        Tiff_BiancoNero_Compresso
    End Enum

    ''' <summary>
    ''' Orientamento delle pagine presenti nel PDF
    ''' </summary>
    Public Enum EnOrientamento
        ''' <summary>
        ''' Tutte le pagine devono avere la stessa orientazione: verticale
        ''' </summary>
        Verticale
        ''' <summary>
        ''' Tutte le pagine devono avere la stessa orientazione: orizzontale
        ''' </summary>
        Orizzontale
        ''' <summary>
        ''' Tutte le pagine vengono spostate alla stessa orientazione della prima pagina
        ''' </summary>
        Originale
    End Enum

    ''' <summary>
    ''' Senso di rotazione della pagina PDF rispetto al suo orientamento naturale
    ''' </summary>
    Public Enum EnSensoRotazione
        ''' <summary>
        ''' Senso orario
        ''' </summary>
        SensoOrario

        ''' <summary>
        ''' Senso antiorario
        ''' </summary>
        SensoAntiorario
    End Enum

    ''' <summary>
    ''' The MIME type must match exactly, as in "image/jpeg". Returns Nothing when no installed
    ''' encoder matches.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As System.Drawing.Imaging.ImageCodecInfo
        Dim j As Integer
        Dim encoders() As System.Drawing.Imaging.ImageCodecInfo = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next
        Return Nothing
    End Function

#Region "PDFSharp"

    Public Shared Sub ImagesToPDF(imagesPath() As String, pdfPath As String)
        AppFX.Imaging.ImageHelper.ImagesToPDF(imagesPath, pdfPath)
    End Sub

    ''' <summary>
    ''' Aggiunge immagine TIFF a file PDF
    ''' </summary>
    ''' <param name="tiffFileName">Percorso completo immagine TIFF da convertire (Each frame haw own resolution)</param>
    ''' <param name="pdfPath">Percorso completo file PDF</param>
    ''' <param name="append">se impostata a true prende il file PDF e gli aggiunge il tiff, altrimenti crea un nuovo PDF dalla tiff</param>
    Public Shared Sub TiffToPdf(ByVal tiffFileName As String, ByVal pdfPath As String, append As Boolean)

        Dim outputDocument As PdfSharp.Pdf.PdfDocument
        If append Then
            ' In append mode pdfPath must already exist and be a readable PDF. New pages are added
            ' after its existing ones, and the result is saved back to the same path.
            outputDocument = PdfSharp.Pdf.IO.PdfReader.Open(pdfPath, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
        Else
            outputDocument = New PdfSharp.Pdf.PdfDocument
        End If

        'count frames in TIFF image 
        Dim img As New System.Drawing.Bitmap(tiffFileName)
        ' The frame count along the Page dimension sets how many PDF pages are added. A
        ' single-frame image yields exactly one page.
        Dim totalPages As Integer = img.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
        img.Dispose()

        'copy every frame from source TIFF to PDF page
        For page As Integer = 0 To totalPages - 1
            ' A fresh Bitmap is opened for every frame and disposed at the end of the iteration.
            ' Only one decoded frame is held at a time, and SelectActiveFrame always starts from a
            ' newly opened image.
            Dim img1 As System.Drawing.Bitmap = New System.Drawing.Bitmap(tiffFileName)

            'select active TIFF frame 
            img1.SelectActiveFrame(Drawing.Imaging.FrameDimension.Page, page)

            'capture image frame
            Dim frameStream As New System.IO.MemoryStream
            img1.Save(frameStream, System.Drawing.Imaging.ImageFormat.Png)
            Dim pdfImage As PdfSharp.Drawing.XImage = PdfSharp.Drawing.XImage.FromStream(frameStream)

            Dim pageOutput As PdfSharp.Pdf.PdfPage

            pageOutput = outputDocument.AddPage
            ' Page size in points comes from each frame's own pixel size and resolution. Example:
            ' 2480 px at 300 dpi is 8.267 in, which is 595.2 pt. Frames with different resolutions
            ' therefore give pages of different sizes.
            ' The frame's resolution is read from the frame itself: the PNG copy above loses it.
            ' A frame without one (0 dpi under libgdiplus) is taken at 96 dpi, as on Windows.
            pageOutput.Width = PdfSharp.Drawing.XUnit.FromInch(img1.Width / If(img1.HorizontalResolution = 0, 96, img1.HorizontalResolution))
            pageOutput.Height = PdfSharp.Drawing.XUnit.FromInch(img1.Height / If(img1.VerticalResolution = 0, 96, img1.VerticalResolution))

            'save TIFF frame to PDF page
            Dim gfx As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(pageOutput, PdfSharp.Drawing.XGraphicsPdfPageOptions.Append)
            gfx.DrawImage(pdfImage, 0, 0, pageOutput.Width.Point, pageOutput.Height.Point)

            gfx.Dispose()
            pdfImage.Dispose()
            pageOutput.Close()

            img1.Dispose()
        Next

        'save and close PDF document
        outputDocument.Save(pdfPath)
        outputDocument.Close()

        outputDocument.Dispose()

    End Sub

    ''' <summary>
    ''' Gira tutte le pagine di un PDF nella stessa direzione
    ''' <para>Impostare orientamento Originale per ruotare le pagine nella direzione dell'orientamento della prima pagina</para>
    ''' </summary>
    ''' <param name="pdfFileOrigine">Percorso file PDF sorgente</param>
    ''' <param name="orientamento">Orientamento delle pagine</param>
    ''' <param name="sensoRotazione">Senso di rotazione delle pagine</param>
    ''' <param name="pdfFileDestinazione">File PDF destinazione</param>
    Public Shared Sub RotatePdf(pdfFileOrigine As String, orientamento As EnOrientamento,
                                    sensoRotazione As EnSensoRotazione, pdfFileDestinazione As String)
        Dim pdfDocument As PdfSharp.Pdf.PdfDocument = Nothing
        Dim PageHeight As Single
        Dim PageWidth As Single
        Try
            pdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(pdfFileOrigine, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
            For pag As Integer = 0 To pdfDocument.PageCount - 1
                PageHeight = pdfDocument.Pages.item(pag).Height
                PageWidth = pdfDocument.Pages.item(pag).Width
                Dim RuotaPagina As Boolean = False
                ' Originale has no Case here, so RuotaPagina stays False and no page is rotated.
                ' Orientation is judged only from width and height; the page's existing Rotate
                ' value is not taken into account.
                Select Case orientamento
                    Case EnOrientamento.Verticale
                        If PageWidth > PageHeight Then
                            RuotaPagina = True
                        End If
                    Case EnOrientamento.Orizzontale
                        If PageHeight > PageWidth Then
                            RuotaPagina = True
                        End If
                End Select
                If RuotaPagina = True Then
                    Select Case sensoRotazione
                        Case EnSensoRotazione.SensoOrario
                            ' Mod keeps the result in 0..270 when starting from 0, 90, 180 or 270.
                            ' For example, 270 + 90 = 360 and 360 Mod 360 gives 0.
                            pdfDocument.Pages.item(pag).Rotate = (pdfDocument.Pages.item(pag).Rotate + 90) Mod 360
                        Case EnSensoRotazione.SensoAntiorario
                            ' VB Mod keeps the sign of the left operand. From 0 the result is -90,
                            ' from 90 it is 0, and from 180 it is 90.
                            pdfDocument.Pages.item(pag).Rotate = (pdfDocument.Pages.item(pag).Rotate - 90) Mod 360
                    End Select
                End If
            Next
            pdfDocument.Save(pdfFileDestinazione)
            pdfDocument.Close()
            pdfDocument.Dispose()

        Catch ex As Exception
            ' Any failure is wrapped with the method name, and the original exception is kept as
            ' InnerException.
            Throw New ApplicationException(String.Format("Errore nel metodo {0}.", MethodBase.GetCurrentMethod.Name), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Metodo per aggiungere un immagine ad un file PDF già esistente
    ''' </summary>
    ''' <param name="imagePath">Percorso immagine da inserire tipo GIF, JPG o PDF</param>
    ''' <param name="pdfPath">Percorso file PDF al quale aggiungere l'immagine</param>
    Public Shared Sub AppendImageToPdf(ByVal imagePath() As String, ByVal pdfPath As String)
        Dim pdfDocument As PdfSharp.Pdf.PdfDocument = Nothing
        Dim xImage As PdfSharp.Drawing.XImage = Nothing
        Try
            pdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(pdfPath, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
            For Each imgPath As String In imagePath
                pdfDocument.Pages.Add(New PdfSharp.Pdf.PdfPage())
                Dim idx As Integer = pdfDocument.Pages.Count - 1
                Dim xGraph As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(pdfDocument.Pages(idx))
                xImage = AppFX.Imaging.ImageHelper.LoadXImage(imgPath)
                ' The new page keeps its default size unless the image is larger, and it only
                ' grows, one dimension at a time. The image is drawn at its own size from the
                ' top-left corner, so a smaller image leaves blank space on the page.
                If pdfDocument.Pages(idx).Width.Point < xImage.Size.Width Then pdfDocument.Pages(idx).Width = PdfSharp.Drawing.XUnit.FromPoint(xImage.Size.Width)
                If pdfDocument.Pages(idx).Height.Point < xImage.Size.Height Then pdfDocument.Pages(idx).Height = PdfSharp.Drawing.XUnit.FromPoint(xImage.Size.Height)
                xGraph.DrawImage(xImage, 0, 0, xImage.Size.Width, xImage.Size.Height)
                xImage.Dispose()
                xGraph.Dispose()
            Next

            pdfDocument.Save(pdfPath)
            pdfDocument.Close()
            pdfDocument.Dispose()
        Catch ex As Exception
            Throw New ApplicationException(String.Format("Errore nel metodo {0}.", MethodBase.GetCurrentMethod.Name), ex)
        End Try

    End Sub

    ''' <summary>
    ''' Metodo per concatenare PDF
    ''' </summary>
    ''' <param name="pdfsPath">Percorso immagini da concatenare</param>
    ''' <param name="pdfPath">Percorso file PDF di destinazione</param>
    Public Shared Sub ConcatenaPdf(pdfsPath() As String, pdfPath As String)
        AppFX.Imaging.ImageHelper.ConcatenaPdf(pdfsPath, pdfPath)
    End Sub

    ''' <summary>
    ''' Restituisce il numero di pagine presenti nel file PDF indicato.
    ''' </summary>
    ''' <param name="pdfPath">Percorso file PDF</param>
    ''' <returns>numero di pagine file PDF</returns>
    Public Shared Function GetPageCount(ByVal pdfPath As String) As Integer
        Try
            Dim pg As Integer
            ' InformationOnly opens the document just far enough to read properties such as
            ' PageCount; no pages are edited.
            Using document As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(pdfPath, PdfSharp.Pdf.IO.PdfDocumentOpenMode.InformationOnly)
                pg = document.PageCount
                document.Close()
            End Using
            Return pg
        Catch ex As Exception
            Throw New ApplicationException(String.Format("Errore nel metodo {0}.", MethodBase.GetCurrentMethod.Name), ex)
        End Try
    End Function

    ''' <summary>
    ''' <para>Restituisce informazioni sull'orientamento del file PDF</para>
    ''' <para>0=disomogeneo</para>
    ''' <para>1=verticale</para>
    ''' <para>2=orizzontale</para>
    ''' </summary>
    ''' <param name="pdfPath">Percorso file pdf</param>
    ''' <returns>
    ''' <para>0=disomogeneo</para>
    ''' <para>1=verticale</para>
    ''' <para>2=orizzontale</para>
    ''' </returns>
    ''' <remarks>Orientamento obsoleto (Da rivedere)</remarks>
    Public Shared Function GetPageLayOut(ByVal pdfPath As String) As Integer
        Dim pdfDocument As PdfSharp.Pdf.PdfDocument = Nothing
        Dim PageHeight As Single
        ' This stays 0 until the first page sets it to 1 or 2. The first page of the other shape
        ' sets it back to 0 and stops the scan. Pages portrait, portrait, landscape give 1, 1,
        ' then 0. A PDF with no pages also returns 0.
        Dim orientamento As Integer '0=disomogeneo;1=verticale;2=orizzontale
        Try
            ' Although the file is opened in Modify mode, it is never saved here, so it is left
            ' unchanged on disk.
            pdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(pdfPath, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
            For pag As Integer = 0 To pdfDocument.PageCount - 1
                PageHeight = pdfDocument.Pages.item(pag).Height
                ' A square page fails this test, so it counts as horizontal (2).
                If CSng(pdfDocument.Pages.item(pag).Width) < PageHeight Then
                    If orientamento = 2 Then
                        orientamento = 0
                        Exit For
                    Else
                        orientamento = 1
                    End If
                Else
                    If orientamento = 1 Then
                        orientamento = 0
                        Exit For
                    Else
                        orientamento = 2
                    End If
                End If
            Next
            pdfDocument.Close()
            Return orientamento
        Catch ex As Exception
            Throw New ApplicationException(String.Format("Errore nel metodo {0}.", MethodBase.GetCurrentMethod.Name), ex)
        End Try
    End Function

    ''' <summary>
    ''' Inserisce del testo al piede di ogni pagina
    ''' </summary>
    ''' <param name="pdfFile">Percorso file PDF</param>
    ''' <param name="text">Testo da inserire</param>
    ''' <param name="fontName">Nome font</param>
    ''' <param name="size">Dimensione font</param>
    ''' <param name="bold">Scritta grassetto</param>
    Public Shared Sub InserisciTestoInfondo(pdfFile As String, text As String,
                                            fontName As String, size As Double, bold As Boolean)
        Dim pdfDocument As PdfSharp.Pdf.PdfDocument = Nothing

        Try
            'Apro il PDF
            pdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(pdfFile, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)

            Dim xFont As PdfSharp.Drawing.XFont
            If bold Then
                xFont = New PdfSharp.Drawing.XFont(fontName, size, PdfSharp.Drawing.XFontStyle.Bold)
            Else
                xFont = New PdfSharp.Drawing.XFont(fontName, size)
            End If

            'Elaboro tutte le pagine
            For Each page As PdfSharp.Pdf.PdfPage In pdfDocument.Pages

                'Creo  XGraphics  per eseguire le elaborazioni sulla pagina corrente
                Dim gfx As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(page)
                'Creo  PdfSharp.Drawing.Layout.XTextFormatter() 
                Dim tf As New PdfSharp.Drawing.Layout.XTextFormatter(gfx)

                'Imposto il rettangolo di scrittura
                Dim layoutRectangle As PdfSharp.Drawing.XRect = New PdfSharp.Drawing.XRect
                'Posizione del rettangolo
                layoutRectangle.X = 20
                ' There is a 20 pt margin on the left, the right and above the bottom edge. On a
                ' 595 x 842 page this gives X 20, Y 822, Width 555 and Height 20, down to the edge.
                layoutRectangle.Y = page.Height.Point - 20
                layoutRectangle.Width = page.Width.Point - 40
                layoutRectangle.Height = 20
                'Disegno il rettangolo di scrittura
                gfx.DrawRectangle(PdfSharp.Drawing.XBrushes.White, layoutRectangle)

                'Imposto allinemanto al centro
                tf.Alignment = PdfSharp.Drawing.Layout.XParagraphAlignment.Center
                'Scrivo il testo
                tf.DrawString(text, xFont, PdfSharp.Drawing.XBrushes.Black, layoutRectangle, PdfSharp.Drawing.XStringFormats.TopLeft)

                'Rilascio xGraphics
                gfx.Dispose()
            Next

            'Salvo il PDF
            pdfDocument.Save(pdfFile)

        Catch ex As Exception
            ' Rethrows with the original stack trace. The Finally block still closes the document.
            Throw
        Finally
            If pdfDocument IsNot Nothing Then
                pdfDocument.Close()
                pdfDocument.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Ridimensiona il file riducendo le dimensioni dell' immagine contenuta nel file
    ''' </summary>
    ''' <param name="pdfFile">File da modificare</param>
    ''' <param name="scaleFactor">Fattore di ridimensionamento espreso in percentuale (0-100)</param>
    Public Shared Sub Ridimensiona(pdfFile As String, scaleFactor As Decimal)
        Dim pdfDocument As PdfSharp.Pdf.PdfDocument = Nothing
        Dim dest_rect As PdfSharp.Drawing.XRect
        Dim form As PdfSharp.Drawing.XPdfForm = Nothing
        Try
            'Apro il form
            form = PdfSharp.Drawing.XPdfForm.FromFile(pdfFile)

            'Preparo nuovo file PDF
            pdfDocument = New PdfSharp.Pdf.PdfDocument

            Dim width As Double
            Dim height As Double
            Dim page As PdfSharp.Pdf.PdfPage

            Dim pageCount As Integer = form.PageCount
            For N As Integer = 1 To pageCount
                ' XPdfForm page numbers are 1-based, which is why N runs from 1 to pageCount.
                form.PageNumber = N
                page = pdfDocument.Pages.Add

                page.Orientation = form.Page.Orientation
                page.Width = form.Page.Width
                page.Height = form.Page.Height

                ' scaleFactor is used as a plain multiplier, not as a percentage. On a 595 x 842
                ' page, 0.5 draws the content in a 297.5 x 421 rectangle anchored at the top-left
                ' corner. The page itself keeps its original size.
                width = page.Width.Point * Convert.ToDouble(scaleFactor)
                height = page.Height.Point * Convert.ToDouble(scaleFactor)

                dest_rect = New PdfSharp.Drawing.XRect(0, 0, width, height)

                Dim xgr As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(page)
                xgr.DrawImage(form, dest_rect)
                xgr.Dispose()


            Next

            'Salvo il PDF
            pdfDocument.Save(pdfFile)

        Catch ex As Exception
            Throw
        Finally
            If form IsNot Nothing Then
                form.Dispose()
            End If
            If pdfDocument IsNot Nothing Then
                pdfDocument.Close()
                pdfDocument.Dispose()
            End If
        End Try
    End Sub

#End Region

#Region "GdPicture"

    ''' <remarks>Occorre eseguire il metodo GdPictureHelper.RegisterDeveloperInfo di AppFXNet prima di utilizzare le funzioni di questo modulo</remarks>
    Private Shared Sub InizializzaGdPicture()
        AppFX.Imaging.GdPictureHelper.RegisterKey()
    End Sub

    ''' <summary>
    ''' Metodo per convertire un TIFF Multipagina in un documento PDF
    ''' </summary>
    ''' <param name="tiffFileName"> Percorso file TIFF</param>
    ''' <param name="pdfPath"> Percorso file PDF di destinazione</param>
    ''' <param name="accoda">Se impostato a True accoda il tiff al ruffile.</param>
    ''' <remarks>Occorre eseguire il metodo GdPictureHelper.RegisterDeveloperInfo di AppFXNet prima di utilizzare le funzioni di questo modulo</remarks>
    Public Shared Sub TiffToPdf_GdPicture(ByVal tiffFileName As String, ByVal pdfPath As String, accoda As Boolean)
        TiffToPdf(tiffFileName, pdfPath, accoda)
    End Sub

    ''' <summary>
    ''' Numeric values outside the defined members reach Case Else and throw.
    ''' </summary>
    Private Shared Function GetOrientamento(value As EnOrientamento) As Enums.EnOrientamento
        Select Case value
            Case EnOrientamento.Originale
                Return Enums.EnOrientamento.Originale
            Case EnOrientamento.Verticale
                Return Enums.EnOrientamento.Verticale
            Case EnOrientamento.Orizzontale
                Return Enums.EnOrientamento.Orizzontale
            Case Else
                Throw New ApplicationException(String.Format("Valore orientamento '{0}' non gestito", value.ToString))
        End Select
    End Function

    Private Shared Function GetSensoRotazione(value As EnSensoRotazione) As Enums.EnSensoRotazione
        Select Case value
            Case EnSensoRotazione.SensoOrario
                Return Enums.EnSensoRotazione.SensoOrario
            Case EnSensoRotazione.SensoAntiorario
                Return Enums.EnSensoRotazione.SensoAntiorario
            Case Else
                Throw New ApplicationException(String.Format("Valore senso rotazione '{0}' non gestito", value.ToString))
        End Select
    End Function

    Private Shared Function GetFormatoImmagine(value As EnFormatoImmagine) As AppFX.Imaging.ImageHelper.EnFormatoImmagine
        Select Case value
            Case EnFormatoImmagine.Gif
                Return AppFX.Imaging.ImageHelper.EnFormatoImmagine.Gif
            Case EnFormatoImmagine.Jpeg
                Return AppFX.Imaging.ImageHelper.EnFormatoImmagine.Jpeg
            Case EnFormatoImmagine.Bmp
                Return AppFX.Imaging.ImageHelper.EnFormatoImmagine.Bmp
            Case EnFormatoImmagine.Png
                Return AppFX.Imaging.ImageHelper.EnFormatoImmagine.Png
            Case EnFormatoImmagine.Tiff
                Return AppFX.Imaging.ImageHelper.EnFormatoImmagine.Tiff
            Case EnFormatoImmagine.Wmf
                Return AppFX.Imaging.ImageHelper.EnFormatoImmagine.Wmf
            Case EnFormatoImmagine.Tiff_BiancoNero_Compresso
                Return AppFX.Imaging.ImageHelper.EnFormatoImmagine.Tiff_BiancoNero_Compresso
            Case Else
                Throw New ApplicationException(String.Format("Valore formato immagine '{0}' non gestito", value.ToString))
        End Select
    End Function

    ''' <summary>
    ''' Restituisce una array con i percorsi delle immagini create dividendo le pagine del PDF
    ''' </summary>
    ''' <param name="pdfPath">percorso file PDF</param>
    ''' <param name="orientamento">Orientamento pagine immagini</param>
    ''' <param name="formato">Formato delle immagini create</param>
    ''' <param name="DPI">Risoluzione immagini espressa in DPI (Dots Per Inch)</param>
    ''' <param name="sensoRotazione">Senso di rotazione delle pagine</param>
    ''' <param name="percorsoDestinazione">Directory di destinazione delle immagini create
    ''' <para>I file verranno salvati con il formato [nome file pdf]_00001.[estensione formato immagine]</para> 
    ''' <para>es: test.pdf diventerà test_00001.gif</para></param>
    ''' <returns> Array stringa con elenco dei percorsi delle immagini create</returns>
    ''' <remarks>Occorre eseguire il metodo GdPictureHelper.RegisterDeveloperInfo di AppFXNet prima di utilizzare le funzioni di questo modulo</remarks>
    Public Shared Function PdfToImages_GdPicture(pdfPath As String,
                                  orientamento As EnOrientamento,
                                  formato As EnFormatoImmagine,
                                 DPI As Single,
                                  sensoRotazione As EnSensoRotazione, Optional percorsoDestinazione As String = "") As String()

        ' The local enums are translated to the helper's enums. A value outside the defined
        ' members throws before any conversion starts.
        Dim myList As IList(Of String) = AppFX.Imaging.ImageHelper.PdfToImages_GdPicture(pdfPath, GetOrientamento(orientamento), GetFormatoImmagine(formato), DPI, GetSensoRotazione(sensoRotazione))

        ' New String(-1) {} is a valid empty array, so an empty result list gives an empty array.
        Dim result() As String = New String(myList.Count - 1) {}

        'Gestisco directory di destinazione
        Dim pathImage As String

        ' GetTempPath already ends with a separator. The separator is added only to a
        ' caller-supplied folder because names are built by concatenation, not Path.Combine.
        If percorsoDestinazione = "" Then
            pathImage = Path.GetTempPath
        Else
            If Not percorsoDestinazione.EndsWith("\") Then
                percorsoDestinazione &= "\"
            End If
            pathImage = percorsoDestinazione
        End If

        pathImage &= Path.GetFileNameWithoutExtension(pdfPath) & "_"

        'Rinomino i file immagine in [nome pdf]_00001.estensione
        Dim newFileName As String
        For cnt As Integer = 0 To myList.Count - 1
            ' Numbering is 1-based and padded to five digits, and the extension comes from the
            ' file the helper produced. Example: report.pdf, image 3, gives report_00003.png.
            ' File.Move throws if the target name already exists.
            newFileName = pathImage & (cnt + 1).ToString("00000") & Path.GetExtension(myList(cnt))
            File.Move(myList(cnt), newFileName)
            result(cnt) = newFileName
        Next

        Return result
    End Function

#End Region

#Region "Debenu"
    ''' <summary>
    ''' Metodo per ruotare le pagine di un file PDF
    ''' </summary>
    ''' <param name="pdfFileOrigine">File PDF sorgente con le pagine da ruotare</param>
    ''' <param name="orientamento">Orientamento (verticale/orizzontale)  che dovranno avere le pagine del file di destinazione</param>
    ''' <param name="sensoRotazione">(senso orario/senso anti-orario) con cui le pagine dovranno essere ruotate</param>
    ''' <param name="pdfFileDestinazione">File PDF al quale applicare le modifiche.</param>
    ''' <remarks>Metodo sperimentale</remarks>
    Public Shared Sub RotatePdf_Debenu(pdfFileOrigine As String, orientamento As EnOrientamento,
                                    sensoRotazione As EnSensoRotazione, pdfFileDestinazione As String)

        Dim QPL As New DebenuPDFLibraryAX1015.PDFLibrary
        Dim ret As Integer
        Dim rotation, newRotation As Integer
        Dim pageHeight, pageWidth As Integer
        Try
        ret = QPL.UnlockKey(DEBENU_LICENSEKEY)
        ' If UnlockKey does not return 1, nothing is loaded or saved, no error is raised, and
        ' pdfFileDestinazione is not written.
        If ret = 1 Then 'Is returns '1' then the demo key was correctly unlocked.

            ' Load a PDF file into the QPDF Library.
            ret = QPL.LoadFromFile(pdfFileOrigine, "")

            ManageReturnValue_Debenu(QPL, ret)

            Dim pages As Integer = QPL.PageCount()

            ' Debenu page numbers are 1-based.
            For Page As Integer = 1 To pages

                ret = QPL.SelectPage(Page)
                ManageReturnValue_Debenu(QPL, ret)

                ' Set the new rotation to zero.
                newRotation = 0

                ' Get the current page rotation.
                rotation = QPL.PageRotation()


                pageHeight = QPL.PageHeight
                pageWidth = QPL.PageWidth

                ' Get the current page's height and width, 
                ' and decide if its appearance is portrait or landscape.
                If (rotation = 0 Or rotation = 180) Then

                    If (pageHeight > pageWidth And orientamento = EnOrientamento.Orizzontale) Then
                        ' Document is Portrait pending rotation.

                        If (rotation = 0) Then
                            If (sensoRotazione = EnSensoRotazione.SensoOrario) Then
                                newRotation = 90
                            Else
                                newRotation = 270
                            End If
                        Else
                            If (sensoRotazione = EnSensoRotazione.SensoOrario) Then
                                newRotation = 270
                            Else
                                newRotation = 90
                            End If
                        End If

                    ElseIf (pageHeight < pageWidth And orientamento = EnOrientamento.Verticale) Then
                        ' Document is Landscape pending rotation.

                        If (rotation = 0) Then
                            If (sensoRotazione = EnSensoRotazione.SensoOrario) Then
                                newRotation = 90
                            Else
                                newRotation = 270
                            End If
                        Else
                            If (sensoRotazione = EnSensoRotazione.SensoOrario) Then
                                newRotation = 270
                            Else
                                newRotation = 90
                            End If
                        End If

                    End If

                Else

                    If (pageHeight > pageWidth And orientamento = EnOrientamento.Verticale) Then
                        ' Document is Portrait pending rotation.

                        If (rotation = 90) Then
                            If (sensoRotazione = EnSensoRotazione.SensoOrario) Then
                                newRotation = 180
                            Else
                                newRotation = 360
                            End If
                        Else
                            If (sensoRotazione = EnSensoRotazione.SensoOrario) Then
                                newRotation = 360
                            Else
                                newRotation = 180
                            End If
                        End If

                    ElseIf (pageHeight < pageWidth And orientamento = EnOrientamento.Orizzontale) Then
                        ' Document is Landscape pending rotation.

                        If (rotation = 90) Then
                            If (sensoRotazione = EnSensoRotazione.SensoOrario) Then
                                newRotation = 180
                            Else
                                newRotation = 360
                            End If
                        Else
                            If (sensoRotazione = EnSensoRotazione.SensoOrario) Then
                                newRotation = 360
                            Else
                                newRotation = 180
                            End If
                        End If

                    End If

                End If

                ' newRotation stays 0 when the page already has the requested orientation, or when
                ' orientamento is Originale. In those cases the page is skipped. Where an upright
                ' result is wanted, the branches above use 360 instead of 0, because a 0 here
                ' would skip the call.
                If newRotation <> 0 Then

                    ' Rotate the current page.
                    ret = QPL.RotatePage(newRotation)
                    ManageReturnValue_Debenu(QPL, ret)
                End If


            Next Page
            ' Save off the document with the new rotation.
            ret = QPL.SaveToFile(pdfFileDestinazione)
            ManageReturnValue_Debenu(QPL, ret)

        End If
        Finally
        COM.KillCom.Obj(QPL)
        End Try
    End Sub

    ''' <summary>
    ''' Metodo per convertire immagini in un documento PDF già esistente
    ''' </summary>
    ''' <param name="imagesPath"> Array percorso immagini da convertire in PDF GIF, TIF, PCX, DCX, JPG, BMP, PNG, RAS, ICO, CLP, CUR, CRW, CR2, NEF, RAF, DNG, ARW</param>
    ''' <param name="pdfPath"> Percorso file PDF di destinazione PDF</param>
    ''' <remarks>Esegue le funzioni del metodo ConvertImagesToPdf_Debenu senza accodare al file pdf.</remarks>
    Public Shared Sub ImagesToPDF_Debenu(imagesPath() As String, pdfPath As String)
        ImagesToPDF_Debenu(imagesPath, pdfPath, False)
    End Sub

    ''' <summary>
    ''' Metodo per convertire immagini in documento PDF
    ''' </summary>
    ''' <param name="imagesPath"> Array percorso immagini da convertire in PDF GIF, TIF, PCX, DCX, JPG, BMP, PNG, RAS, ICO, CLP, CUR, CRW, CR2, NEF, RAF, DNG, ARW</param>
    ''' <param name="pdfPath"> Percorso file PDF di destinazione PDF</param>
    ''' <param name="accoda">True =Il file verrà accodato al pdf già esistente, False= Dopo la creazione, questo, andrà a sovrascrivere il file pdf già presente.</param>
    Public Shared Sub ImagesToPDF_Debenu(imagesPath() As String, pdfPath As String, accoda As Boolean)
        Dim ret As Integer
        Dim imagePath As String
        Dim pageHeight As Integer
        Dim pageWidth As Integer
        Dim imagePages As Integer
        ' The first frame is drawn on the page that exists after NewDocument. Every later frame
        ' adds a page with NewPage first, so the page count equals the total number of frames.
        Dim firstPageRendered As Boolean = True

        ' Create a new QPDF Library component.
        Dim QPL As New DebenuPDFLibraryAX1015.PDFLibrary

        Try
        ' Unlock the Qpdf Library if this is the demo verion.
        ret = QPL.UnlockKey(DEBENU_LICENSEKEY)
        ' If UnlockKey does not return 1, no PDF is produced and no error is raised.
        If ret = 1 Then 'Is returns '1' then the demo key was correctly unlocked.

            ' Create a new document.
            QPL.NewDocument()
            For Each imagePath In imagesPath

                ' Check that image file actually exists.
                If (IO.File.Exists(imagePath) = False) Then
                    ' A missing image aborts the whole conversion, and no file is saved.
                    Throw New FileNotFoundException("File immagine non trovato.", imagePath)
                End If

                ' Get the number of pages in the image. Note: some image formats only have
                '   one page, in which case ImageDocumentPages will return 0.
                imagePages = QPL.GetImagePageCount(imagePath)

                ' Ensure at least one page in image.
                If (imagePages = 0) Then imagePages = 1

                ' Draw image to QPdf document.
                For p As Integer = 1 To imagePages

                    ' Create a new page if this is not the first page to be rendered.
                    If (firstPageRendered = False) Then
                        QPL.NewPage()
                    Else
                        firstPageRendered = False
                    End If

                    ' Add this image to the PDF page.
                    ret = QPL.AddImageFromFile(imagePath, -1 * p)
                    ' The result is the new image's ID, 0 when the image could not be read.
                    If ret = 0 Then ManageReturnValue_Debenu(QPL, ret)

                    ' Square images count as portrait. 842 x 595 pt is A4 at 72 pt per inch. The
                    ' image is stretched to fill the whole page, so its aspect ratio is not kept:
                    ' a 1000 x 1000 image becomes 595 x 842.
                    If (QPL.ImageWidth() > QPL.ImageHeight()) Then
                        ' Image is Landscape (oriented on the horizonatal).
                        pageHeight = 595
                        pageWidth = 842

                    Else
                        ' Image is Potrait (oriented vertically).
                        pageHeight = 842
                        pageWidth = 595

                    End If

                    ' Select the page's dimensions.
                    ret = QPL.SetPageDimensions(pageWidth, pageHeight)

                    ' Set the PDF Origin to top left.
                    ret = QPL.SetOrigin(1)

                    ' Draw the image across the page in PDF coordinates starting at the top-left.
                    ret = QPL.DrawImage(0, 0, pageWidth, pageHeight)

                Next p

            Next
            If accoda Then
                ' GetTempFileName creates an empty file on disk. The PDF is written to that name
                ' with ".pdf" appended, so it is a separate file. Both are deleted after the merge.
                Dim tempFile As String = IO.Path.GetTempFileName
                Dim tempPath As String = tempFile & ".pdf"
                ret = QPL.SaveToFile(tempPath)
                ' Concatena file elaborati
                ConcatenaPdf_Debenu(New String() {pdfPath, tempPath}, pdfPath)
                IO.File.Delete(tempPath)
                IO.File.Delete(tempFile)
            Else
                ' Save the PDF document.
                ret = QPL.SaveToFile(pdfPath)
            End If
            ' In append mode ret holds the SaveToFile result for the temporary file, not a result
            ' from the merge.
            ManageReturnValue_Debenu(QPL, ret)

        End If

        Finally
        COM.KillCom.Obj(QPL)
        End Try
    End Sub

    ''' <summary>
    ''' Metodo per concatenare PDF
    ''' </summary>
    ''' <param name="pdfsPath">Array percorso file PDF da concatenare (in ordine cronologico) ".pdf"</param>
    ''' <param name="pdfPath">Percorso file PDF di destinazione</param>
    Public Shared Sub ConcatenaPdf_Debenu(pdfsPath() As String, pdfPath As String)
        ' The list name is only a key inside this QPL instance; it is emptied again after the
        ' merge.
        Dim strListName As String = "FilesToMerge"
        Dim pdfPathFile As String
        Dim QPL As New DebenuPDFLibraryAX1015.PDFLibrary

        Try
        Dim ret As Integer = QPL.UnlockKey(DEBENU_LICENSEKEY)
        If ret = 1 Then 'Is returns '1' then the demo key was correctly unlocked.
            For Each pdfPathFile In pdfsPath
                ' Check that PDF document file actually exists.
                If (IO.File.Exists(pdfPathFile) = False) Then
                    ' Every path is checked before merging starts, so a missing file aborts the
                    ' merge before anything is written.
                    Throw New FileNotFoundException("File pdf non trovato.", pdfPathFile)
                End If
                ' Add a file to the list named 'FilesToMerge'.
                QPL.AddToFileList(strListName, pdfPathFile)
            Next
            ' merge files into destination file
            ret = QPL.MergeFileList(strListName, pdfPath)
            ' Clear the internal file list named 'FilesToMerge'.
            QPL.ClearFileList(strListName)
            ManageReturnValue_Debenu(QPL, ret)
        End If
        Finally
        COM.KillCom.Obj(QPL)
        End Try

    End Sub

    ''' <summary>
    ''' Metodo per convertire un file PDF in immagini
    ''' </summary>
    ''' <param name="pdfPath">File PDF preso in carico e trasformato in immagine.</param>
    ''' <param name="formato">Formato nel quale le immagini verranno convertite</param>
    ''' <param name="DPI">Risoluzione espressa in DPI (Dots Per Inch)</param>
    ''' <param name="percorsoDestinazione">Directory di destinazione con il formato [nome file pdf]_0.[estensione immagine]; es. test.pdf diventerà test_0.gif</param>
    ''' <returns>Array stringa con elenco delle immagini convertite </returns>
    Public Shared Function PdfToImages_Debenu(pdfPath As String, formato As EnFormatoImmagine_Debenu, DPI As Double, percorsoDestinazione As String) As String()
        Return PdfToImages_Debenu(pdfPath, formato, DPI, percorsoDestinazione, False)
    End Function

    ''' <summary>
    ''' Metodo per convertire un file PDF in immagini
    ''' </summary>
    ''' <param name="pdfPath">File PDF preso in carico e trasformato in immagine.</param>
    ''' <param name="formato">Formato nel quale le immagini verranno convertite</param>
    ''' <param name="DPI">Risoluzione espressa in DPI (Dots Per Inch)</param>
    ''' <param name="percorsoDestinazione">Directory di destinazione con il formato [nome file pdf]_0.[estensione immagine]; es. test.pdf diventerà test_0.gif</param>
    ''' <param name="generaNomiImmaginiRandom">Se impostato a True genera nomi immagini random nella cartella temp convertite dai dati contenuti nella busta</param>
    ''' <returns>Array stringa con elenco delle immagini convertite </returns>
    Public Shared Function PdfToImages_Debenu(pdfPath As String, formato As EnFormatoImmagine_Debenu, DPI As Double, percorsoDestinazione As String, generaNomiImmaginiRandom As Boolean) As String()
        Dim ret As Integer
        Dim estensioneImmagine As String = ""
        Dim id As Integer
        Dim page_count As Integer
        Dim ImageType As Integer
        Dim QPL As New DebenuPDFLibraryAX1015.PDFLibrary
        Dim listaImmagini As New List(Of String)

        Try
        ret = QPL.UnlockKey(DEBENU_LICENSEKEY)
        ' If UnlockKey does not return 1, the method returns an empty array.
        If ret = 1 Then 'Is returns '1' then the demo key was correctly unlocked.
            ' Load a PDF file into the QPDF Library.
            ret = QPL.LoadFromFile(pdfPath, "")
            ManageReturnValue_Debenu(QPL, ret)
            ' The selected document id is kept so that RemoveDocument can release this document
            ' after rendering.
            id = QPL.SelectedDocument()
            page_count = QPL.PageCount()

            ' Each format maps to a numeric render type in the same order as the enum, 0 to 10.
            ' TIFF_LZW and TIFF_G4 share the .tiff extension, and EMF and EMF_PIU share .emf.
            Select Case formato
                Case EnFormatoImmagine_Debenu.BMP
                    ImageType = 0
                    estensioneImmagine = "bmp"
                Case EnFormatoImmagine_Debenu.JPEG
                    ImageType = 1
                    estensioneImmagine = "jpeg"
                Case EnFormatoImmagine_Debenu.WMF
                    ImageType = 2
                    estensioneImmagine = "wmf"
                Case EnFormatoImmagine_Debenu.EMF
                    ImageType = 3
                    estensioneImmagine = "emf"
                Case EnFormatoImmagine_Debenu.EPS
                    ImageType = 4
                    estensioneImmagine = "eps"
                Case EnFormatoImmagine_Debenu.PNG
                    ImageType = 5
                    estensioneImmagine = "png"
                Case EnFormatoImmagine_Debenu.GIF
                    ImageType = 6
                    estensioneImmagine = "gif"
                Case EnFormatoImmagine_Debenu.TIFF_LZW
                    ImageType = 7
                    estensioneImmagine = "tiff"
                Case EnFormatoImmagine_Debenu.EMF_PIU
                    ImageType = 8
                    estensioneImmagine = "emf"
                Case EnFormatoImmagine_Debenu.HTML5
                    ImageType = 9
                    estensioneImmagine = "html"
                Case EnFormatoImmagine_Debenu.TIFF_G4
                    ImageType = 10
                    estensioneImmagine = "tiff"
                Case Else
                    Throw New ApplicationException("Formato immagine non supportato.")
            End Select
            estensioneImmagine = "." & estensioneImmagine
            Dim imageNamePath As String
            If generaNomiImmaginiRandom Then
                ' GetTempPath makes imageNamePath absolute. Path.Combine then returns the second
                ' argument unchanged, so with random names the images go to the temp folder and
                ' percorsoDestinazione is ignored.
                imageNamePath = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
            Else
                Dim infoFile As IO.FileInfo = New FileInfo(pdfPath)
                ' This drops exactly the last four characters of the file name, so "test.pdf"
                ' becomes "test". Only a four-character extension such as ".pdf" is removed
                ' cleanly.
                imageNamePath = infoFile.Name.Remove(infoFile.Name.Length - 4)
            End If

            ' Example of rendering by page and saving to files.
            ret = QPL.RenderDocumentToFile(DPI, 1, page_count, ImageType, IO.Path.Combine(percorsoDestinazione, imageNamePath & "_" & "%p" & estensioneImmagine))

            ManageReturnValue_Debenu(QPL, ret)

            ' Close the QPDF Library document.
            ret = QPL.RemoveDocument(id)

            For cnt As Integer = 1 To page_count
                ' The list is rebuilt on the assumption that %p becomes the plain, unpadded page
                ' number. Example: test.pdf, page 3, PNG gives test_3.png. If the rendered names
                ' differ, these entries will not match files on disk.
                listaImmagini.Add(IO.Path.Combine(percorsoDestinazione, imageNamePath & "_" & CStr(cnt) & estensioneImmagine))
            Next

        End If

        Finally
        ' Release the Qpdf object.
        COM.KillCom.Obj(QPL)
        End Try

        ' The array is empty when the unlock failed.
        Return listaImmagini.ToArray

    End Function

    Private Shared Sub ManageReturnValue_Debenu(qpl As DebenuPDFLibraryAX1015.PDFLibrary, ret As Integer)
        If ret <> 1 Then
            ' Any return value other than 1 is treated as failure, and the library's LastErrorCode
            ' is added to the message.
            Throw New ApplicationException("Errore Debenu, codice: " & qpl.LastErrorCode)
        End If
    End Sub

    ''' <summary>
    ''' Ridimensiona il file riducendo le dimensioni dell'immagine contenuta nel file
    ''' </summary>
    ''' <param name="pdfFile">File da modificare</param>
    ''' <param name="scaleFactor">Fattore di ridimensionamento espreso in percentuale (0-100)</param>
    Public Shared Sub Ridimensiona_Debenu(pdfFile As String, scaleFactor As Decimal)

        Dim old_width, old_Height, old_x, old_y As Double
        Dim ret As Integer
        Dim pdfPage As Integer

        Dim QPL As New DebenuPDFLibraryAX1015.PDFLibrary

        Try
            ' Unlock the Qpdf Library if this is the demo verion.
            ret = QPL.UnlockKey(DEBENU_LICENSEKEY)
            ' Unlike the other Debenu methods, a failed unlock throws here instead of returning
            ' silently.
            ManageReturnValue_Debenu(QPL, ret)

            ' Laod the PDF.
            ret = QPL.LoadFromFile(pdfFile, "")
            ManageReturnValue_Debenu(QPL, ret)

            ' Scale PDF file
            QPL.SetOrigin(1)

            For p As Integer = 1 To QPL.PageCount

                ' Sect the page to scale
                QPL.SelectPage(1)

                old_width = QPL.PageWidth()
                old_Height = QPL.PageHeight()

                ' Worked example: a 595 x 842 page with scaleFactor 0.8 gives old_x 59.5 and old_y
                ' 84.2. The captured page is redrawn as 476 x 673.6, centred on a new page of the
                ' original size. With a factor of 1 the offsets are 0 and the page is copied
                ' unchanged.
                old_x = old_width * (1 - Convert.ToDouble(scaleFactor)) / 2
                old_y = old_Height * (1 - Convert.ToDouble(scaleFactor)) / 2

                pdfPage = QPL.CapturePage(1)

                QPL.NewPage()
                QPL.SetPageDimensions(old_width, old_Height)
                ret = QPL.DrawCapturedPage(pdfPage, old_x, old_y, old_width - 2 * old_x, old_Height - 2 * old_y)
                ManageReturnValue_Debenu(QPL, ret)

            Next

            ' The scaled pages overwrite the source file.
            ret = QPL.SaveToFile(pdfFile)
            ManageReturnValue_Debenu(QPL, ret)

        Finally

            COM.KillCom.Obj(QPL)

        End Try
    End Sub

    ''' <summary>
    ''' Inserisce un testo nel piede di pagina
    ''' </summary>
    ''' <param name="pdfFile">Documento elaborato</param>
    ''' <param name="text">Testo da indicare nel piede di pagina</param>
    ''' <param name="fontName">Nome del carattere da utilizzare</param>
    ''' <param name="size">Dimensione caratteri</param>
    Public Shared Sub InserisciTestoInfondo_Debenu(pdfFile As String, text As String, fontName As String, size As Integer)

        Dim ret As Integer

        Dim QPL As New DebenuPDFLibraryAX1015.PDFLibrary

        Try
            ' Unlock the Qpdf Library if this is the demo verion.
            ret = QPL.UnlockKey(DEBENU_LICENSEKEY)
            ManageReturnValue_Debenu(QPL, ret)

            ' Laod the PDF.
            ret = QPL.LoadFromFile(pdfFile, "")
            ManageReturnValue_Debenu(QPL, ret)

            ' Set the PDF origin to top left.
            QPL.SetOrigin(1)

            For p As Integer = 1 To QPL.PageCount

                ' Select the page
                QPL.SelectPage(p)

                ' Set the current font to be used for subsequent text writing.
                SetFont(QPL, fontName, size)

                ' The origin was set to top-left, so the text starts 20 pt from the left edge and
                ' 20 pt above the bottom edge.
                ret = QPL.DrawText(20, QPL.PageHeight - 20, text)
                ManageReturnValue_Debenu(QPL, ret)

            Next

            ' Save off the PDF's modifications.
            ret = QPL.SaveToFile(pdfFile)
            ManageReturnValue_Debenu(QPL, ret)

        Finally

            COM.KillCom.Obj(QPL)

        End Try

    End Sub

    ''' <summary>
    ''' Fonts already in the document are checked first, by case-insensitive name, so the same
    ''' TrueType font is not added twice.
    ''' </summary>
    Private Shared Sub SetFont(QPL As DebenuPDFLibraryAX1015.PDFLibrary, fontName As String, size As Double)
        Dim fontID As Integer
        Dim fontFound As Boolean
        ' Test to see if this font has already been processed.
        For cnt As Integer = 0 To QPL.FindFonts - 1

            ' Get the font from the document's internal font list and set it as the current font.
            fontID = QPL.GetFontID(cnt)
            QPL.SelectFont(fontID)

            ' If the current font's name is the same as the requested font, then set our flag.
            If (String.Equals(fontName, QPL.FontName(), StringComparison.InvariantCultureIgnoreCase) = True) Then

                fontFound = True
                Exit For

            End If
        Next

        ' Test for the font flag state.
        If (fontFound = False) Then

            ' Not found in document so add to font.
            fontID = QPL.AddTrueTypeFont(fontName, 0)

            ' Test to see if font was added to document.
            If (fontID = 0) Then
                ' Could not be added so instead use the standard Helvetica font, unless Helvetica
                ' itself is the font that could not be added.
                If Not String.Equals(fontName, "Helvetica", StringComparison.InvariantCultureIgnoreCase) Then SetFont(QPL, "Helvetica", 12)
            Else
                ' Set the current font to the newly added font.
                QPL.SelectFont(fontID)
            End If
        End If

        ' Set the current font size.
        QPL.SetTextSize(size)
    End Sub

#End Region

End Class
End Namespace
