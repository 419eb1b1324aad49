Option Strict Off

Namespace PDF
''' <summary>
''' The three GUIDs below identify the class, its COM interface and its events interface to COM
''' clients; changing them breaks clients already registered against them.
''' </summary>
<Microsoft.VisualBasic.ComClass(PdfComLib.ClassId, PdfComLib.InterfaceId, PdfComLib.EventsId)>
Public Class PdfComLib
    Public Const ClassId As String = "594d9db7-9f87-4ec6-a133-7502a9254c11"

    Public Const InterfaceId As String = "afa2ea67-86ca-45c0-b9a9-3190d0a4bfe1"

    Public Const EventsId As String = "a654396c-7749-4baf-a02b-43de62074484"

    ''' <summary>
    ''' COM activation requires a public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Every failure is rethrown as ApplicationException carrying the inner exception's full text,
    ''' including its stack trace. COM callers therefore see the details in the error description,
    ''' but the original exception type is lost.
    ''' </summary>
    Public Sub ImagesToPDF(imagePath As String(), pdfPath As String)
        Try
            PdfLib.ImagesToPDF(imagePath, pdfPath)
        Catch ex As Exception
            Throw (New ApplicationException(ex.ToString))
        End Try
    End Sub

    Public Sub AppendImageToPdf(imagePath As String(), pdfPath As String)
        Try
            PdfLib.AppendImageToPdf(imagePath, pdfPath)
        Catch ex As Exception
            Throw (New ApplicationException(ex.ToString))
        End Try
    End Sub

    Public Function GetPageCount(pdfPath As String) As Integer
        Try
            Return PdfLib.GetPageCount(pdfPath)
        Catch ex As Exception
            Throw (New ApplicationException(ex.ToString))
        End Try
    End Function

    Public Function GetPageLayOut(pdfPath As String) As Integer
        Try
            Return PdfLib.GetPageLayOut(pdfPath)
        Catch ex As Exception
            Throw (New ApplicationException(ex.ToString))
        End Try
    End Function

    Public Sub ConcatenaPdf(pdfsPath As String(), pdfPath As String)
        Try
            PdfLib.ConcatenaPdf(pdfsPath, pdfPath)
        Catch ex As Exception
            Throw (New ApplicationException(ex.ToString))
        End Try
    End Sub

    Public Sub TiffToPdf(tiffFileName As String, pdfPath As String, append As Boolean)
        Try
            PdfLib.TiffToPdf(tiffFileName, pdfPath, append)
        Catch ex As Exception
            Throw (New ApplicationException(ex.ToString))
        End Try
    End Sub

    Public Sub TiffToPdf_GdPicture(tiffFileName As String, pdfPath As String, append As Boolean)
        Try
            PdfLib.TiffToPdf_GdPicture(tiffFileName, pdfPath, append)
        Catch ex As Exception
            Throw (New ApplicationException(ex.ToString))
        End Try
    End Sub

    ''' <summary>
    ''' If percorsoDestinazione is omitted, it is passed to PdfLib as an empty string. The exposed
    ''' name differs from the PdfLib method it forwards to.
    ''' </summary>
    Public Function PdfToImages(pdfPath As String, orientamento As PdfLib.EnOrientamento, formato As PdfLib.EnFormatoImmagine, DPI As Single, sensoRotazione As PdfLib.EnSensoRotazione, Optional percorsoDestinazione As String = "") As String()
        Try
            Return PdfLib.PdfToImages_GdPicture(pdfPath, orientamento, formato, DPI, sensoRotazione, percorsoDestinazione)
        Catch ex As Exception
            Throw (New ApplicationException(ex.ToString))
        End Try
    End Function


    Public Sub RotatePdf(pdfFileOrigine As String, orientamento As PdfLib.EnOrientamento, sensoRotazione As PdfLib.EnSensoRotazione, pdfFileDestinazione As String)
        Try
            PdfLib.RotatePdf(pdfFileOrigine, orientamento, sensoRotazione, pdfFileDestinazione)
        Catch ex As Exception
            Throw (New ApplicationException(ex.ToString))
        End Try
    End Sub

#Region "LIBRERIA DEBENU"
    ''' <summary>
    ''' Utility: ruota le pagine del Pdf nel senso specificato
    ''' </summary>
    ''' <param name="pdfFileOrigine">File pdf da ruotare</param>
    ''' <param name="orientamento">Orientamento finale delle pagine. Specificando Null viene consevato lo stesso orientamento delle pagine originariamente,
    ''' mentre specificando Verticale tutte le pagine saranno girate in verticale e specificando orizzontale orizzontali.
    ''' La rotazione avviene nel sensoRotazione specificato. Se l'orientamento finale della pagina è lo stesso di quella originale,
    ''' ruota per un totale di 360 gradi, se e' diversa ruota sempre per 90 gradi pre il confronto con l'orientamento da raggiungere.
    ''' </param>
    ''' <param name="sensoRotazione">Senso orario o antiorario della rotazione del documento</param>
    ''' <param name="pdfFileDestinazione">File destinazione della rotazione, se specificano strina vuota il file originale viene sovrascritto</param>
    Public Sub RotatePdf_Debenu(pdfFileOrigine As String, orientamento As PdfLib.EnOrientamento, sensoRotazione As PdfLib.EnSensoRotazione, pdfFileDestinazione As String)
        ' Unlike the methods above, the calls in this region have no Try/Catch. Exceptions reach
        ' COM callers exactly as thrown by PdfLib, without being wrapped in ApplicationException.
        PdfLib.RotatePdf_Debenu(pdfFileOrigine, orientamento, sensoRotazione, pdfFileDestinazione)
    End Sub

    ''' <summary>
    ''' Accoda o crea un nuovo file Pdf con le diverse immagini
    ''' </summary>
    Public Sub ImagesToPDF_Debenu(imagesPath As String(), pdfPath As String, append As Boolean)
        PdfLib.ImagesToPDF_Debenu(imagesPath, pdfPath, append)
    End Sub

    ''' <summary>
    ''' Concatena una serie di file PDF
    ''' </summary>
    Public Sub ConcatenaPdf_Debenu(pdfsPath As String(), pdfPath As String)
        PdfLib.ConcatenaPdf_Debenu(pdfsPath, pdfPath)
    End Sub

    Public Function PdfToImages_Debenu(pdfPath As String, formato As PdfLib.EnFormatoImmagine_Debenu, DPI As Double, percorsoDestinazione As String) As String()
        Return PdfLib.PdfToImages_Debenu(pdfPath, formato, DPI, percorsoDestinazione)
    End Function

    ''' <summary>
    ''' Ridimensiona il file Pdf sulla base dello scaleFactor
    ''' </summary>
    Public Sub Ridimensiona_Debenu(pdfFile As String, scaleFactor As Decimal)
        PdfLib.Ridimensiona_Debenu(pdfFile, scaleFactor)
    End Sub

    ''' <summary>
    ''' Inserisce un testo in fondo al file PDF, centrato nella paginia. Il file iniziale verrà sovrascritto
    ''' </summary>
    ''' <param name="text">Testo da inserire</param>
    ''' <param name="fontName">Nome del font da usare per il testo</param>
    ''' <param name="size">Dimensione del font da usare per il testo</param>
    Public Sub InserisciTestoInfondo_Debenu(pdfFile As String, text As String, fontName As String, size As Integer)
        PdfLib.InserisciTestoInfondo_Debenu(pdfFile, text, fontName, size)
    End Sub
#End Region

End Class
End Namespace
