' Builds an .xls workbook from a tab-delimited text file. The template is copied to the
' destination and the copy is loaded with NPOI. Each text line becomes a row of string cells on
' the first sheet, below the template's rows, and the result is written back over the destination.
' FileTemplate_XLS, Destinazione_XLS and FileOrigine_TXT must be set before Genera_XLS_From_TXT is
' called. TotaleRighe_TXT only sizes the progress display and does not limit how many lines are
' read.
Namespace FileSolleciti
Public Class CreaFileXLS
    '*******************************************************************************************
    '                               Variabili private della classe
    '-------------------------------------------------------------------------------------------
    Dim IB_Date As New LanroNor.Timing.IBDate
#Region "Variabili"
    Dim iFileOrigine_TXT As String
    Dim iFileTemplate_XLS As String
    Dim iDestinazione_XLS As String
    Dim iTotaleRighe_TXT As Integer
    Dim bCreaFileXLS As Boolean
#End Region

#Region "Proprieta'"
    '*******************************************************************************************
    '                                    Proprieta'
    '-------------------------------------------------------------------------------------------
    Public Property CreaFileXLS As Boolean
        Get
            Return bCreaFileXLS
        End Get
        Set(ByVal value As Boolean)
            bCreaFileXLS = value
        End Set
    End Property
    Public Property TotaleRighe_TXT As Integer
        Get
            Return iTotaleRighe_TXT
        End Get
        Set(ByVal value As Integer)
            iTotaleRighe_TXT = value
        End Set
    End Property
    Public Property FileOrigine_TXT As String
        Get
            Return iFileOrigine_TXT
        End Get
        Set(ByVal value As String)
            iFileOrigine_TXT = value
        End Set
    End Property
    Public Property FileTemplate_XLS As String
        Get
            Return iFileTemplate_XLS
        End Get
        Set(ByVal value As String)
            iFileTemplate_XLS = value
        End Set
    End Property
    Public Property Destinazione_XLS As String
        Get
            Return iDestinazione_XLS
        End Get
        Set(ByVal value As String)
            iDestinazione_XLS = value
        End Set
    End Property
#End Region


    '*******************************************************************************************
    '                                   Metodi pubblici della classe
    '-------------------------------------------------------------------------------------------
    Public Sub Genera_XLS_From_TXT()
        ' Il file di destinazione parte da una copia del modello, che resta com'e'
        IO.File.Copy(iFileTemplate_XLS, iDestinazione_XLS, True)
        Dim workbook As NPOI.HSSF.UserModel.HSSFWorkbook
        ' The stream is closed before the final write, which reopens the same file with
        ' FileMode.Create.
        Using template As New IO.FileStream(iDestinazione_XLS, IO.FileMode.Open, IO.FileAccess.Read)
            workbook = New NPOI.HSSF.UserModel.HSSFWorkbook(template)
        End Using
        ' New rows start after LastRowNum, so a template whose last row index is 3 gets the first
        ' line at row 4. An empty sheet starts at 0.
        Dim foglio As NPOI.SS.UserModel.ISheet = workbook.GetSheetAt(0)
        ' Le righe del TXT vanno sotto quelle che il modello ha gia'
        Dim primaRiga As Integer = If(foglio.PhysicalNumberOfRows = 0, 0, foglio.LastRowNum + 1)

        Using esito As New EsitoFileXLS
            ' If the file has more lines than this total, the bar stops at Maximum while writing
            ' continues.
            esito.Avanzamento.Maximum = iTotaleRighe_TXT
            esito.Avanzamento.Step = 1
            esito.Show()
            Dim lette As Integer = 0
            ' Un record per riga, campi separati da tabulazione, un campo per cella
            For Each record As String In IO.File.ReadLines(iFileOrigine_TXT)
                ' Consecutive tabs give empty strings, so later fields keep their column. A line
                ' with no tab fills one cell.
                Dim campi() As String = record.Split(ControlChars.Tab)
                Dim rigaXLS As NPOI.SS.UserModel.IRow = foglio.CreateRow(primaRiga + lette)
                For colonna As Integer = 0 To campi.Length - 1
                    rigaXLS.CreateCell(colonna).SetCellValue(campi(colonna))
                Next
                lette += 1
                esito.Avanzamento.PerformStep()
                esito.Label1.Text = "Riga " & lette & " di " & iTotaleRighe_TXT
                ' Lets the form repaint during the loop.
                System.Windows.Forms.Application.DoEvents()
            Next

            ' Create truncates the copied template, which is replaced by the whole in-memory
            ' workbook.
            Using destinazione As New IO.FileStream(iDestinazione_XLS, IO.FileMode.Create)
                workbook.Write(destinazione)
            End Using
            esito.Close()
        End Using
    End Sub
End Class
End Namespace
