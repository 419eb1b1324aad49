Imports System.IO
Imports LanroNor.PDF
Imports Xunit

''' <summary>
''' Each test gets its own instance of this class in xUnit, so the field initializer gives every
''' test a fresh folder from TestFiles.NewFolder and the file names used below cannot collide
''' between tests.
''' </summary>
Public Class PdfTests
    Private ReadOnly folder As String = TestFiles.NewFolder

    Private Function InFolder(name As String) As String
        Return Path.Combine(folder, name)
    End Function

    <Fact>
    Public Sub ImagesToPDF_MakesOnePageAnImage_SizedFromItsResolution_Or96Dpi()
        ' Saved here, a GIF is indexed and a JPEG has no resolution.
        Using picture As Drawing.Bitmap = TestFiles.LoadImage(TestFiles.Png(InFolder("c.png"), 300, 200))
            picture.Save(InFolder("c.gif"), Drawing.Imaging.ImageFormat.Gif)
            picture.Save(InFolder("d.jpg"), Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        ' The four inputs cover a 96 dpi PNG, a JPEG whose header says 150 dpi, an indexed GIF and
        ' a JPEG without a resolution, and the expected sizes below follow that order.
        Dim images() As String = {TestFiles.Png(InFolder("a.png"), 200, 300), TestFiles.Jpeg(InFolder("b.jpg"), 300, 150, 150), InFolder("c.gif"), InFolder("d.jpg")}
        Dim pdf As String = InFolder("out.pdf")

        Call New PdfComLib().ImagesToPDF(images, pdf)

        ' Page sizes are pixels × 72 / dpi: a.png 200 × 300 at 96 dpi gives 150 × 225 pt, b.jpg
        ' 300 × 150 at 150 dpi gives 144 × 72 pt, and both 300 × 200 images without a resolution
        ' fall back to 96 dpi and give 225 × 150 pt.
        Dim sizes = TestFiles.PageSizes(pdf)
        Assert.Equal(New Double() {150, 225, 0}, sizes(0))
        Assert.Equal(New Double() {144, 72, 0}, sizes(1))
        Assert.Equal(New Double() {225, 150, 0}, sizes(2))
        Assert.Equal(New Double() {225, 150, 0}, sizes(3))
        Assert.Equal(4, sizes.Count)
        ' At 96 dpi the 225 × 150 pt GIF page renders at 300 × 200 px, one pixel per image pixel,
        ' so (5, 5) lies in the black top-left block and (295, 195) in the SteelBlue area, whose
        ' blue component is 180.
        Using page As Drawing.Bitmap = TestFiles.RenderPage(pdf, 3, 96)
            Assert.True(page.GetPixel(5, 5).B < 60)
            Assert.True(page.GetPixel(295, 195).B > 150)
        End Using
    End Sub

    <Fact>
    Public Sub AppendImageToPdf_AddsAPageThatGrowsOnlyWhereTheImageIsLarger()
        ' The existing 100 × 100 page must come through unchanged, ahead of the appended pages.
        Dim pdf As String = TestFiles.Pdf(InFolder("doc.pdf"), {100, 100})

        Using picture As Drawing.Bitmap = TestFiles.LoadImage(TestFiles.Png(InFolder("c.png"), 300, 200))
            picture.Save(InFolder("c.gif"), Drawing.Imaging.ImageFormat.Gif)
        End Using

        PdfLib.AppendImageToPdf({TestFiles.Png(InFolder("wide.png"), 900, 300), InFolder("c.gif")}, pdf)

        Dim sizes = TestFiles.PageSizes(pdf)
        Assert.Equal(New Double() {100, 100, 0}, sizes(0))
        ' wide.png is 900 × 300 px at 96 dpi, which is 675 × 225 pt, so the 595 × 842 pt page
        ' widens to 675 and keeps its 842 pt height; the 225 × 150 pt GIF fits, so its page stays
        ' 595 × 842.
        Assert.Equal(New Double() {675, 842, 0}, sizes(1))
        Assert.Equal(New Double() {595, 842, 0}, sizes(2))
    End Sub

    <Fact>
    Public Sub GetPageCount_CountsPages_AndWrapsErrors()
        Assert.Equal(3, PdfLib.GetPageCount(TestFiles.Pdf(InFolder("three.pdf"), {100, 200}, {100, 200}, {200, 100})))

        ' A missing file surfaces as an ApplicationException with a fixed message that keeps the
        ' underlying exception as InnerException.
        Dim fault = Assert.Throws(Of ApplicationException)(Sub() PdfLib.GetPageCount(InFolder("missing.pdf")))
        Assert.Equal("Errore nel metodo GetPageCount.", fault.Message)
        Assert.NotNull(fault.InnerException)
    End Sub

    <Fact>
    Public Sub PdfComLib_WrapsTheFullErrorText()
        ' Through PdfComLib the message must contain both the method's error text and the file
        ' name, not only the fixed text.
        Dim fault = Assert.Throws(Of ApplicationException)(Sub() Call New PdfComLib().GetPageCount(InFolder("missing.pdf")))

        Assert.Contains("Errore nel metodo GetPageCount.", fault.Message)
        Assert.Contains("missing.pdf", fault.Message)
    End Sub

    <Fact>
    Public Sub GetPageLayOut_PortraitLandscapeOrMixed()
        ' Portrait pages only give 1, a landscape page with a square one gives 2, and a mix of
        ' portrait and landscape gives 0.
        Assert.Equal(1, PdfLib.GetPageLayOut(TestFiles.Pdf(InFolder("p.pdf"), {100, 200}, {100, 200})))
        Assert.Equal(2, PdfLib.GetPageLayOut(TestFiles.Pdf(InFolder("l.pdf"), {200, 100}, {150, 150})))
        Assert.Equal(0, PdfLib.GetPageLayOut(TestFiles.Pdf(InFolder("m.pdf"), {100, 200}, {200, 100}, {100, 200})))
    End Sub

    <Fact>
    Public Sub ConcatenaPdf_JoinsThePagesInOrder()
        Dim first As String = TestFiles.Pdf(InFolder("1.pdf"), {100, 200})
        Dim second As String = TestFiles.Pdf(InFolder("2.pdf"), {200, 100}, {300, 300})
        Dim pdf As String = InFolder("joined.pdf")

        PdfLib.ConcatenaPdf({first, second}, pdf)

        ' Only widths are compared: 100 from the first file, then 200 and 300 from the second,
        ' proving both the order of files and the order of pages within a file.
        Assert.Equal({100.0, 200.0, 300.0}, TestFiles.PageSizes(pdf).Select(Function(size) size(0)))
    End Sub

    <Fact>
    Public Sub TiffToPdf_NewPdf_OnePageAFrame_SizedFromTheFrameAndFilledByIt()
        ' Frame 1 is 2480 × 40 px at 300 dpi, so 595.2 × 9.6 pt; frame 2 is 300 × 200 px at 50
        ' dpi, so 432 × 288 pt.
        Dim tiff As String = TestFiles.Tiff(InFolder("scan.tif"), {2480, 40, 300}, {300, 200, 50})
        Dim pdf As String = InFolder("scan.pdf")

        PdfLib.TiffToPdf(tiff, pdf, False)

        Dim sizes = TestFiles.PageSizes(pdf)
        Assert.Equal(2, sizes.Count)
        Assert.Equal(New Double() {595.2, 9.6, 0}, sizes(0))
        Assert.Equal(New Double() {432, 288, 0}, sizes(1))
        Using page As Drawing.Bitmap = TestFiles.RenderPage(pdf, 2, 72)
            ' TestFiles.Tiff writes every sample as 150, so a red value of 150 three pixels from
            ' the bottom-right corner shows the frame is drawn right out to the page edge.
            Assert.Equal(150, page.GetPixel(page.Width - 3, page.Height - 3).R)
        End Using
    End Sub

    <Fact>
    Public Sub TiffToPdf_Append_AddsTheFramesAfterTheExistingPages()
        ' One 100 pt wide page already exists and must stay first after both appends.
        Dim pdf As String = TestFiles.Pdf(InFolder("doc.pdf"), {100, 200})

        ' Saved here, a TIFF has no resolution: its page is sized at 96 dpi.
        Using picture As Drawing.Bitmap = TestFiles.LoadImage(TestFiles.Png(InFolder("c.png"), 300, 200))
            picture.Save(InFolder("plain.tif"), Drawing.Imaging.ImageFormat.Tiff)
        End Using

        PdfLib.TiffToPdf(TestFiles.Tiff(InFolder("scan.tif"), {300, 200, 100}, {200, 300, 100}), pdf, True)
        PdfLib.TiffToPdf(InFolder("plain.tif"), pdf, True)

        ' The 100 dpi frames become 216 and 144 pt wide, and the 300 px TIFF written without a
        ' resolution becomes 225 pt wide at 96 dpi.
        Assert.Equal({100.0, 216.0, 144.0, 225.0}, TestFiles.PageSizes(pdf).Select(Function(size) size(0)))
    End Sub

    <Fact>
    Public Sub TiffToPdf_GdPicture_ConvertsTheSameWay()
        Dim pdf As String = InFolder("scan.pdf")

        ' The same two 100 dpi frames must give the same 216 and 144 pt widths as TiffToPdf.
        PdfLib.TiffToPdf_GdPicture(TestFiles.Tiff(InFolder("scan.tif"), {300, 200, 100}, {200, 300, 100}), pdf, False)

        Assert.Equal({216.0, 144.0}, TestFiles.PageSizes(pdf).Select(Function(size) size(0)))
    End Sub

    <Fact>
    Public Sub PdfToImages_TurnsPagesClockwiseToPortrait_AndNamesThemAfterThePdf()
        ' Page 1 is already portrait, and page 2 is landscape and must be turned; at 72 dpi one
        ' pixel is one point.
        Dim pdf As String = TestFiles.Pdf(InFolder("report.pdf"), {100, 200}, {200, 100})
        Dim destination As String = Path.Combine(folder, "images")
        Directory.CreateDirectory(destination)

        Dim images() As String = PdfLib.PdfToImages_GdPicture(pdf, PdfLib.EnOrientamento.Verticale, PdfLib.EnFormatoImmagine.Png, 72, PdfLib.EnSensoRotazione.SensoOrario, destination)

        ' Names are the destination, a backslash, the PDF's name without extension and a
        ' five-digit page number starting at 1.
        Assert.Equal({destination & "\report_00001.png", destination & "\report_00002.png"}, images)
        Using turned As Drawing.Bitmap = TestFiles.LoadImage(images(1))
            ' The 200 × 100 page's dark red block covers x 0–100 and y 0–50; turned clockwise it
            ' covers x 50–100 and y 0–100, so (90, 10) has DarkRed's red of 139 and (10, 10) is
            ' white.
            Assert.Equal(New Drawing.Size(100, 200), turned.Size)
            ' The page's dark red top-left quarter ends up top right after a clockwise turn.
            Assert.Equal(139, turned.GetPixel(90, 10).R)
            Assert.Equal(255, turned.GetPixel(10, 10).R)
        End Using
    End Sub

    <Fact>
    Public Sub PdfToImages_Originale_TurnsToTheFirstPage_Anticlockwise_IntoTheTempFolder()
        ' A random name keeps these images, which go to the shared temp folder, apart from those
        ' of other runs.
        Dim pdf As String = TestFiles.Pdf(InFolder("wide" & Path.GetRandomFileName & ".pdf"), {200, 100}, {100, 200})

        Dim images() As String = New PdfComLib().PdfToImages(pdf, PdfLib.EnOrientamento.Originale, PdfLib.EnFormatoImmagine.Jpeg, 36, PdfLib.EnSensoRotazione.SensoAntiorario)

        Assert.Equal(2, images.Length)
        ' Path.GetTempPath ends with a separator and GetDirectoryName does not, so one is added
        ' before comparing.
        Assert.Equal(Path.GetTempPath, Path.GetDirectoryName(images(1)) & Path.DirectorySeparatorChar)
        Assert.EndsWith("_00002.jpg", images(1))
        Using turned As Drawing.Bitmap = TestFiles.LoadImage(images(1))
            ' Page 2 is 100 × 200 pt, which is 50 × 100 px at 36 dpi, and turning it to match the
            ' landscape first page gives 100 × 50; its red block at x 0–25, y 0–50 moves to x
            ' 0–50, y 25–50, so (10, 45) has almost no green.
            Assert.Equal(New Drawing.Size(100, 50), turned.Size)
            ' Anticlockwise the top-left quarter ends up bottom left.
            Assert.True(turned.GetPixel(10, 45).G < 60)
        End Using
        ' The images sit in the temp folder, not in the test's folder, so they are deleted here.
        For Each image In images
            File.Delete(image)
        Next
    End Sub

    <Fact>
    Public Sub RotatePdf_TurnsOnlyThePagesOfTheOtherOrientation()
        Dim pdf As String = TestFiles.Pdf(InFolder("mixed.pdf"), {100, 200}, {200, 100})
        Dim rotated As String = InFolder("rotated.pdf")

        PdfLib.RotatePdf(pdf, PdfLib.EnOrientamento.Verticale, PdfLib.EnSensoRotazione.SensoOrario, rotated)

        ' The third value of each size is the page's Rotate: Verticale gives only the landscape
        ' page 90.
        Assert.Equal({0.0, 90.0}, TestFiles.PageSizes(rotated).Select(Function(size) size(2)))

        PdfLib.RotatePdf(pdf, PdfLib.EnOrientamento.Originale, PdfLib.EnSensoRotazione.SensoOrario, rotated)

        ' With Originale neither page gets a Rotate value.
        Assert.Equal({0.0, 0.0}, TestFiles.PageSizes(rotated).Select(Function(size) size(2)))
    End Sub

    <Fact>
    Public Sub InserisciTestoInfondo_WritesTheFooterOnEveryPage_OnAWhiteStrip()
        ' PdfSharp needs a font resolver before it can draw the Arial footer text.
        TestFiles.UseDejaVuFonts()
        Dim pdf As String = InFolder("doc.pdf")
        ' A 400 × 300 px image at 96 dpi makes a 300 × 225 pt page.
        PdfLib.ImagesToPDF({TestFiles.Png(InFolder("a.png"), 400, 300), TestFiles.Png(InFolder("b.png"), 300, 400)}, pdf)

        PdfLib.InserisciTestoInfondo(pdf, "Pagina di prova", "Arial", 10, True)

        Dim text As String = TestFiles.PdfText(pdf)
        ' Splitting on the footer text gives one more piece than the number of times it occurs, so
        ' 2 means once on each of the two pages.
        Assert.Equal(2, text.Split({"Pagina di prova"}, StringSplitOptions.None).Length - 1)
        ' The 300 x 225 pt page is filled by the image; the footer's 20 pt strip is white.
        Using page As Drawing.Bitmap = TestFiles.RenderPage(pdf, 1, 72)
            ' Pixel (275, 222) lies in the bottom 20 pt strip and (275, 200) just above it, in the
            ' SteelBlue image.
            Assert.Equal(Drawing.Color.White.ToArgb, page.GetPixel(275, 222).ToArgb)
            Assert.Equal(Drawing.Color.SteelBlue.ToArgb, page.GetPixel(275, 200).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub Ridimensiona_ShrinksTheContentAndKeepsThePageSize()
        ' Before resizing, the dark red block fills the top-left 100 × 100 pt.
        Dim pdf As String = TestFiles.Pdf(InFolder("doc.pdf"), {200, 200})

        PdfLib.Ridimensiona(pdf, 0.5D)

        Assert.Equal(New Double() {200, 200, 0}, TestFiles.PageSizes(pdf)(0))
        Using page As Drawing.Bitmap = TestFiles.RenderPage(pdf, 1, 72)
            ' After scaling by 0.5 the block still covers (20, 20) but no longer reaches (75, 75),
            ' which is white, while the page stays 200 × 200.
            Assert.Equal(139, page.GetPixel(20, 20).R)
            Assert.Equal(255, page.GetPixel(75, 75).G)
        End Using
    End Sub

    <Fact>
    Public Sub Debenu_LicenceRefused_WritesNothing()
        Dim pdf As String = TestFiles.Pdf(InFolder("doc.pdf"), {100, 200})
        Dim image As String = TestFiles.Png(InFolder("a.png"), 20, 20)
        ' These Debenu calls must neither throw nor write any output; PdfToImages_Debenu returns
        ' an empty list.
        Dim com As New PdfComLib()

        com.RotatePdf_Debenu(pdf, PdfLib.EnOrientamento.Orizzontale, PdfLib.EnSensoRotazione.SensoOrario, InFolder("r.pdf"))
        com.ImagesToPDF_Debenu({image}, InFolder("i.pdf"), False)
        com.ConcatenaPdf_Debenu({pdf, pdf}, InFolder("c.pdf"))
        Assert.Empty(com.PdfToImages_Debenu(pdf, PdfLib.EnFormatoImmagine_Debenu.PNG, 72, folder))

        ' Only the two input files remain in the folder, so none of r.pdf, i.pdf, c.pdf or an
        ' image was created.
        Assert.Equal({"a.png", "doc.pdf"}, Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).OrderBy(Function(name) name))
    End Sub

    <Fact>
    Public Sub Debenu_LicenceRefused_ResizeAndFooterThrow()
        Dim pdf As String = TestFiles.Pdf(InFolder("doc.pdf"), {100, 200})

        Dim resize = Assert.Throws(Of ApplicationException)(Sub() PdfLib.Ridimensiona_Debenu(pdf, 0.5D))
        Dim footer = Assert.Throws(Of ApplicationException)(Sub() PdfLib.InserisciTestoInfondo_Debenu(pdf, "x", "Arial", 10))

        ' ResizeAndFooter, unlike the calls in the previous test, report the refusal as an
        ' exception that carries code 2.
        Assert.Equal("Errore Debenu, codice: 2", resize.Message)
        Assert.Equal("Errore Debenu, codice: 2", footer.Message)
    End Sub
End Class
