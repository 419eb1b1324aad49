''' <summary>
''' STAND-IN for the Debenu Quick PDF Library 10.15 ActiveX (DebenuPDFLibraryAX1015.PDFLibrary),
''' a commercial COM library that can't be had here. It holds only the members LanroNor calls.
''' The library is licensed and no key is valid here: UnlockKey always refuses, LastErrorCode
''' reports that refusal, and every other member does what a locked library does: nothing,
''' returning failure (0, or an empty name).
''' </summary>
Public Class PDFLibrary

    ''' <summary>Error code reported after the licence key is refused.</summary>
    Public Const LicenzaRifiutata As Integer = 2

    Private _lastErrorCode As Integer

    Public Function UnlockKey(licenseKey As String) As Integer
        ' The licenseKey argument is never read, so even a valid key is refused here, whereas the
        ' real library returns 1 and unlocks itself when given a valid key.
        _lastErrorCode = LicenzaRifiutata
        Return 0
    End Function

    Public Function LastErrorCode() As Integer
        Return _lastErrorCode
    End Function

    Public Function LoadFromFile(fileName As String, password As String) As Integer
        Return 0
    End Function

    Public Function SaveToFile(fileName As String) As Integer
        Return 0
    End Function

    Public Function NewDocument() As Integer
        Return 0
    End Function

    Public Function NewPage() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Always 0 here, whereas the real library returns the number of pages in the selected
    ''' document, so a loop over the pages does nothing.
    ''' </summary>
    Public Function PageCount() As Integer
        Return 0
    End Function

    Public Function SelectPage(pageNumber As Integer) As Integer
        Return 0
    End Function

    Public Function SelectedDocument() As Integer
        Return 0
    End Function

    Public Function RemoveDocument(documentID As Integer) As Integer
        Return 0
    End Function

    Public Function PageRotation() As Integer
        Return 0
    End Function

    Public Function RotatePage(newRotation As Integer) As Integer
        Return 0
    End Function

    Public Function PageWidth() As Double
        Return 0
    End Function

    Public Function PageHeight() As Double
        Return 0
    End Function

    Public Function SetPageDimensions(newPageWidth As Double, newPageHeight As Double) As Integer
        Return 0
    End Function

    Public Function SetOrigin(origin As Integer) As Integer
        Return 0
    End Function

    Public Function GetImagePageCount(fileName As String) As Integer
        Return 0
    End Function

    Public Function AddImageFromFile(fileName As String, options As Integer) As Integer
        Return 0
    End Function

    Public Function ImageWidth() As Integer
        Return 0
    End Function

    Public Function ImageHeight() As Integer
        Return 0
    End Function

    Public Function DrawImage(left As Double, top As Double, width As Double, height As Double) As Integer
        Return 0
    End Function

    Public Function AddToFileList(listName As String, fileName As String) As Integer
        Return 0
    End Function

    Public Function MergeFileList(listName As String, outputFileName As String) As Integer
        Return 0
    End Function

    Public Function ClearFileList(listName As String) As Integer
        Return 0
    End Function

    Public Function RenderDocumentToFile(dpi As Double, startPage As Integer, endPage As Integer, options As Integer, fileName As String) As Integer
        Return 0
    End Function

    Public Function CapturePage(pageNumber As Integer) As Integer
        Return 0
    End Function

    Public Function DrawCapturedPage(captureID As Integer, left As Double, top As Double, width As Double, height As Double) As Integer
        Return 0
    End Function

    Public Function DrawText(xPos As Double, yPos As Double, text As String) As Integer
        Return 0
    End Function

    Public Function FindFonts() As Integer
        Return 0
    End Function

    Public Function GetFontID(index As Integer) As Integer
        Return 0
    End Function

    Public Function SelectFont(fontID As Integer) As Integer
        Return 0
    End Function

    Public Function FontName() As String
        Return ""
    End Function

    Public Function AddTrueTypeFont(fontName As String, embed As Integer) As Integer
        Return 0
    End Function

    Public Function SetTextSize(textSize As Double) As Integer
        Return 0
    End Function
End Class
