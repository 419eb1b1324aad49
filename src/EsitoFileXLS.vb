''' <summary>
''' Hooks the base Load event to a handler with an empty body.
''' </summary>
Public Class EsitoFileXLS

    Private Sub EsitoFileXLS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
