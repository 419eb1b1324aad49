' Releases a COM object, or each COM object in a collection, through Marshal.ReleaseComObject, and
' forces a full garbage collection after every item.
Namespace COM
Public Class KillCom
    'Funzione
    Public Shared Sub KillList(ByVal lista)
        If Not lista Is Nothing Then
            For Each element In lista
                Obj(element)
            Next
        End If
    End Sub

    Public Shared Sub Obj(ByVal obj As Object)
        If (Not obj Is Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(obj) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
        End If
        obj = Nothing
        System.GC.Collect()
    End Sub

End Class
End Namespace
