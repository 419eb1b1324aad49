Imports LanroNor.PDF

' Makes out.pdf from the images given on the command line, writes a footer on every page,
' then prints the page count and layout:  mono Example.exe out.pdf image1.png image2.jpg
Module Program
    Sub Main(args As String())
        If args.Length < 2 Then
            Console.WriteLine("usage: Example.exe out.pdf image [image ...]")
            Environment.Exit(1)
        End If
        PdfSharp.Fonts.GlobalFontSettings.FontResolver = New DejaVuFontResolver()

        Dim pdfPath As String = args(0)
        PdfLib.ImagesToPDF(args.Skip(1).ToArray(), pdfPath)
        PdfLib.InserisciTestoInfondo(pdfPath, "LanroNor - " & DateTime.Now.ToString("dd/MM/yyyy"), "Arial", 10, False)

        Console.WriteLine("PDF: " & pdfPath)
        Console.WriteLine("Pagine: " & PdfLib.GetPageCount(pdfPath))
        Console.WriteLine("Orientamento (0 misto, 1 verticale, 2 orizzontale): " & PdfLib.GetPageLayOut(pdfPath))
    End Sub
End Module
