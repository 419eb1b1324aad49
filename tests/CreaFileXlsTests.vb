Imports System.IO
Imports System.Windows.Forms
Imports LanroNor.FileSolleciti
Imports NPOI.HSSF.UserModel
Imports Xunit

Public Class CreaFileXlsTests
    Private ReadOnly folder As String = TestFiles.NewFolder

    ''' <summary>
    ''' NPOI's StringCellValue throws on a numeric cell, and GetRow gives Nothing for a row that was
    ''' never created. So every compared cell must be stored as text and no row may be skipped.
    ''' </summary>
    Private Shared Function Rows(xls As String) As List(Of String())
        Using stream As New FileStream(xls, FileMode.Open, FileAccess.Read)
            Dim sheet = New HSSFWorkbook(stream).GetSheetAt(0)
            Return Enumerable.Range(0, sheet.LastRowNum + 1).Select(Function(r) sheet.GetRow(r).Cells.Select(Function(cell) cell.StringCellValue).ToArray).ToList
        End Using
    End Function

    <Fact>
    Public Sub Genera_XLS_From_TXT_WritesTheRecordsBelowTheTemplate_WithTheProgressWindow()
        Dim template As String = Path.Combine(folder, "modello.xls")
        Dim workbook As New HSSFWorkbook()
        Using stream As New FileStream(template, FileMode.Create)
            Dim header = workbook.CreateSheet("Solleciti").CreateRow(0)
            header.CreateCell(0).SetCellValue("Cliente")
            header.CreateCell(1).SetCellValue("Fattura")
            header.CreateCell(2).SetCellValue("Importo")
            workbook.Write(stream)
        End Using
        ' The bytes are kept so that the test can later show the job wrote to Destinazione_XLS and
        ' left the template untouched.
        Dim templateBytes() As Byte = File.ReadAllBytes(template)
        Dim txt As String = Path.Combine(folder, "solleciti.txt")
        File.WriteAllLines(txt, {"Rossi" & vbTab & "12/2026" & vbTab & "100,50", "Bianchi" & vbTab & "15/2026" & vbTab & "20", "Verdi" & vbTab & "" & vbTab & "7"})
        ' TotaleRighe_TXT is 3, matching the three lines written, so the bar's maximum is expected
        ' to be 3.
        Dim crea As New CreaFileXLS With {.FileOrigine_TXT = txt, .FileTemplate_XLS = template, .Destinazione_XLS = Path.Combine(folder, "sollecito.xls"), .TotaleRighe_TXT = 3}

        ' The window is watched from a timer that ticks while the job lets the window work.
        Dim seen As New List(Of String)
        ' A Windows Forms timer ticks only on this thread's message loop, and its 1 ms interval
        ' samples the window as often as the loop allows.
        Using watcher As New Timer With {.Interval = 1}
            AddHandler watcher.Tick, Sub()
                                         ' The window is found by its title, and Single requires
                                         ' exactly one ProgressBar and one Label on it.
                                         For Each form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Text = "Creazione File Sollecito XLS")
                                             Dim bar = form.Controls.OfType(Of ProgressBar).Single
                                             ' Each sample reads as "Visible value/maximum label",
                                             ' for example "True 1/3 Riga 1 di 3".
                                             seen.Add(form.Visible & " " & bar.Value & "/" & bar.Maximum & " " & form.Controls.OfType(Of Label).Single.Text)
                                         Next
                                     End Sub
            watcher.Start()
            crea.Genera_XLS_From_TXT()
        End Using

        ' "100,50" and "12/2026" come back as the same text, so the job must write them as strings
        ' rather than as numbers or dates. The empty middle field of Verdi must still be a created
        ' cell.
        Assert.Equal({New String() {"Cliente", "Fattura", "Importo"}, New String() {"Rossi", "12/2026", "100,50"},
                      New String() {"Bianchi", "15/2026", "20"}, New String() {"Verdi", "", "7"}}, Rows(crea.Destinazione_XLS))
        Assert.Equal(templateBytes, File.ReadAllBytes(template))
        Assert.NotEmpty(seen)
        ' The first sample is taken with the window visible and the bar already on row 1 of 3.
        Assert.StartsWith("True 1/3 Riga 1 di 3", seen(0))
        ' By the time the job returns, its window must be closed.
        Assert.Empty(Application.OpenForms.Cast(Of Form).Where(Function(f) f.Text = "Creazione File Sollecito XLS"))
    End Sub
End Class
