' Joins a drawing code with an optional addition, separated by one space, trimming trailing spaces
' from the code.
Namespace Torretec.Magazzini_Logistica
    Public Class Articoli

        Public Function DisNew(sDisegno As String, Optional sDisAggiunta As String = "") As String
            If sDisAggiunta.Trim <> "" Then
                Return RTrim(sDisegno) & " " & Trim(sDisAggiunta)
            Else
                Return RTrim(sDisegno)
            End If
        End Function

    End Class
End Namespace
