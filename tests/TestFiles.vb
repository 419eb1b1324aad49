Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' Files the tests make for themselves, in a folder of their own under the temp folder.
''' </summary>
Public Class TestFiles
    Public Shared Function NewFolder() As String
        ' A random name under the temp folder gives each call a new, empty folder; nothing here
        ' deletes it.
        Dim folder As String = Path.Combine(Path.GetTempPath, "lanronor-" & Path.GetRandomFileName)
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Shared Sub UseDejaVuFonts()
        ' The resolver is a global setting, so it is set only while none is set and repeated calls
        ' keep the first one.
        If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then
            PdfSharp.Fonts.GlobalFontSettings.FontResolver = New DejaVuFontResolver()
        End If
    End Sub

    Private Shared Function Picture(width As Integer, height As Integer) As Bitmap
        ' Each image is SteelBlue with a black block over its top-left width \ 4 × height \ 4
        ' pixels, e.g. 75 × 50 for 300 × 200, so pixel checks can tell where the image sits or how
        ' it was turned.
        Dim bmp As New Bitmap(width, height, PixelFormat.Format24bppRgb)
        Using gfx As Graphics = Graphics.FromImage(bmp)
            gfx.Clear(Color.SteelBlue)
            gfx.FillRectangle(Brushes.Black, 0, 0, width \ 4, height \ 4)
        End Using
        Return bmp
    End Function

    ''' <summary>True-colour PNG; libgdiplus writes it at 96 dpi.</summary>
    Public Shared Function Png(fileName As String, width As Integer, height As Integer) As String
        ' The resolution is left to the writer, so the tests expect 96 dpi for these files.
        Using bmp As Bitmap = Picture(width, height)
            bmp.Save(fileName, ImageFormat.Png)
        End Using
        Return fileName
    End Function

    ''' <summary>JPEG whose JFIF header is given a density in dots per inch.</summary>
    Public Shared Function Jpeg(fileName As String, width As Integer, height As Integer, dpi As Short) As String
        ' The JPEG is first saved normally, and its JFIF density is then overwritten in place.
        Using bmp As Bitmap = Picture(width, height)
            bmp.Save(fileName, ImageFormat.Jpeg)
        End Using
        Dim bytes() As Byte = File.ReadAllBytes(fileName)
        ' This assumes the JFIF APP0 segment starts at offset 2: byte 13 is the density unit (1 =
        ' dots per inch), 14–15 the horizontal and 16–17 the vertical density, big-endian, so 150
        ' dpi becomes 0, 150 in both.
        bytes(13) = 1
        bytes(14) = CByte(dpi >> 8) : bytes(15) = CByte(dpi And 255)
        bytes(16) = bytes(14) : bytes(17) = bytes(15)
        File.WriteAllBytes(fileName, bytes)
        Return fileName
    End Function

    ''' <summary>
    ''' Uncompressed RGB TIFF, one frame each {width, height, dpi}; libgdiplus can't write more than one.
    ''' </summary>
    Public Shared Function Tiff(fileName As String, ParamArray frames()() As Integer) As String
        ' The file is written in one pass, and each IFD is placed after its frame's data; the
        ' pointer that leads to it is patched once its offset is known.
        Using writer As New BinaryWriter(File.Create(fileName))
            ' As a little-endian Int32 this writes the bytes "II", 42, 0, the header of a
            ' little-endian TIFF; the next four bytes are the first IFD pointer, filled in later.
            writer.Write(&H2A4949)
            Dim nextIfdPointer As Long = writer.BaseStream.Position
            writer.Write(0)
            For Each frame() As Integer In frames
                Dim bitsPerSample As Long = writer.BaseStream.Position
                ' Three BitsPerSample values do not fit in an entry's 4-byte field, so they are
                ' stored here and the entry points to them.
                writer.Write(New Short() {8, 8, 8}.SelectMany(AddressOf BitConverter.GetBytes).ToArray)
                Dim resolution As Long = writer.BaseStream.Position
                ' The resolution rational is dpi / 1, shared by the X and Y resolution entries.
                writer.Write(frame(2)) : writer.Write(1)
                Dim pixels As Long = writer.BaseStream.Position
                ' Uncompressed RGB takes 3 bytes per pixel, e.g. 2480 × 40 × 3 = 297,600 bytes,
                ' all set to 150.
                Dim size As Integer = frame(0) * frame(1) * 3
                writer.Write(Enumerable.Repeat(CByte(150), size).ToArray)
                ' TIFF offsets must be even, so a padding byte keeps the IFD on a word boundary.
                If writer.BaseStream.Position Mod 2 = 1 Then writer.Write(CByte(0))
                Dim ifd As Long = writer.BaseStream.Position
                ' The header's pointer, or the previous IFD's next pointer, is set to this IFD,
                ' chaining the frames in order.
                writer.Seek(CInt(nextIfdPointer), SeekOrigin.Begin) : writer.Write(CInt(ifd))
                writer.Seek(CInt(ifd), SeekOrigin.Begin)
                ' tag, type (3 short, 4 long, 5 rational), count, value or offset
                Dim entries()() As Long = {
                    New Long() {256, 4, 1, frame(0)}, New Long() {257, 4, 1, frame(1)}, New Long() {258, 3, 3, bitsPerSample},
                    New Long() {259, 3, 1, 1}, New Long() {262, 3, 1, 2}, New Long() {273, 4, 1, pixels},
                    New Long() {277, 3, 1, 3}, New Long() {278, 4, 1, frame(1)}, New Long() {279, 4, 1, size},
                    New Long() {282, 5, 1, resolution}, New Long() {283, 5, 1, resolution}, New Long() {296, 3, 1, 2}}
                ' The tags are, in ascending order as TIFF requires, width, height, bits per
                ' sample, no compression, RGB photometry, strip offset, 3 samples, one strip of
                ' all rows, strip byte count, X and Y resolution and inch as the unit.
                writer.Write(CShort(entries.Length))
                For Each entry() As Long In entries
                    writer.Write(CShort(entry(0))) : writer.Write(CShort(entry(1))) : writer.Write(CInt(entry(2)))
                    ' A single SHORT value is left-justified in the 4-byte field and padded with
                    ' zero; every other entry writes a 4-byte value or offset.
                    If entry(1) = 3 AndAlso entry(2) = 1 Then
                        writer.Write(CShort(entry(3))) : writer.Write(CShort(0))
                    Else
                        writer.Write(CInt(entry(3)))
                    End If
                Next
                ' The last IFD's next pointer stays 0, which ends the chain.
                nextIfdPointer = writer.BaseStream.Position
                writer.Write(0)
            Next
        End Using
        Return fileName
    End Function

    ''' <summary>A PDF with one page a size {width, height} in points.</summary>
    Public Shared Function Pdf(fileName As String, ParamArray sizes()() As Double) As String
        Using document As New PdfSharp.Pdf.PdfDocument
            For Each size() As Double In sizes
                Dim page As PdfSharp.Pdf.PdfPage = document.AddPage
                page.Width = PdfSharp.Drawing.XUnit.FromPoint(size(0))
                page.Height = PdfSharp.Drawing.XUnit.FromPoint(size(1))
                Using gfx As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(page)
                    ' Each page gets a dark red block over its top-left width/2 × height/2, which
                    ' render checks use.
                    gfx.DrawRectangle(PdfSharp.Drawing.XBrushes.DarkRed, 0, 0, size(0) / 2, size(1) / 2)
                End Using
            Next
            document.Save(fileName)
        End Using
        Return fileName
    End Function

    Public Shared Function PageSizes(pdfPath As String) As List(Of Double())
        Using document As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(pdfPath, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
            ' Each page becomes {width, height, rotate} in points, rounded to one decimal so that
            ' values like 595.2 compare exactly.
            Return document.Pages.Cast(Of PdfSharp.Pdf.PdfPage).Select(Function(page) New Double() {Math.Round(page.Width.Point, 1), Math.Round(page.Height.Point, 1), page.Rotate}).ToList
        End Using
    End Function

    ''' <summary>Text of the PDF's pages, read back by poppler's pdftotext.</summary>
    Public Shared Function PdfText(pdfPath As String) As String
        ' The "-" argument makes pdftotext write the text to standard output.
        Dim psi As New ProcessStartInfo("pdftotext", """" & pdfPath & """ -")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using reader As Process = Process.Start(psi)
            ' Output is read to the end before waiting, so the child cannot block on a full pipe.
            Dim text As String = reader.StandardOutput.ReadToEnd
            reader.WaitForExit()
            Return text
        End Using
    End Function

    ''' <summary>One page rendered by poppler's pdftoppm at the given resolution.</summary>
    Public Shared Function RenderPage(pdfPath As String, page As Integer, dpi As Integer) As Bitmap
        ' A new folder per call, with -singlefile, means the result is always prefix.png with no
        ' page-number suffix.
        Dim prefix As String = Path.Combine(NewFolder, "page")
        Process.Start("pdftoppm", String.Format("-r {0} -f {1} -l {1} -singlefile -png ""{2}"" ""{3}""", dpi, page, pdfPath, prefix)).WaitForExit()
        Return LoadImage(prefix & ".png")
    End Function

    ''' <summary>Loads an image through File, which takes the library's backslash paths (MONO_IOMAP).</summary>
    Public Shared Function LoadImage(fileName As String) As Bitmap
        ' The bitmap is built from an in-memory copy of the file's bytes, so the file is not kept
        ' open through the Bitmap.
        Using stream As New MemoryStream(File.ReadAllBytes(fileName))
            Return New Bitmap(stream)
        End Using
    End Function
End Class
