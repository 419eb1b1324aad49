Namespace IOUtils
    Public Class UtilitaIO
        ''' <summary>
        ''' Verifica se il percorso fornito punta a un drive di rete.
        ''' </summary>
        ''' <param name="percorso">Percorso di un file o cartella</param>
        ''' <returns>True se il percorso è su unità di rete, False se è locale</returns>
        Public Function isNetworkDrive(percorso As String) As Boolean
            Dim rootDrive As String = System.IO.Path.GetPathRoot(percorso)
            Dim allDrives() As System.IO.DriveInfo = System.IO.DriveInfo.GetDrives()

            For Each drive In allDrives
                ' Roots are compared ignoring case, so "c:\" matches a drive named "C:\". A UNC or
                ' relative path matches no drive root and ends up returning False.
                If String.Equals(drive.RootDirectory.Name, rootDrive, StringComparison.OrdinalIgnoreCase) Then
                    Return drive.DriveType = System.IO.DriveType.Network
                End If
            Next

            Return False
        End Function
    End Class
End Namespace
