Imports System.Runtime.InteropServices

Namespace Torretec.Utility
    Public Class Gestione_File_Ini
        ''' <summary>
        ''' VBByRefStr passes the VB string by reference so the native call can fill
        ''' lpReturnedString in place. CharSet.Auto selects the Unicode entry point on Windows NT
        ''' systems.
        ''' </summary>
        <DllImport("kernel32.dll", EntryPoint:="GetPrivateProfileString", CharSet:=CharSet.Auto, SetLastError:=True)>
        Private Shared Function GetPrivateProfileString(
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String,
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String,
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String,
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String,
        ByVal nSize As Integer,
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String
        ) As Integer
        End Function

        <DllImport("kernel32.dll", EntryPoint:="WritePrivateProfileString", CharSet:=CharSet.Auto, SetLastError:=True)>
        Private Shared Function WritePrivateProfileString(
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String,
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String,
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String,
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String
        ) As Integer
        End Function

        ' ----------------------------------------------------------------------------------
        ' Ges_INI legge o scrive un valore stringa da/su un file INI
        ' Parametri:
        ' sCampo = nome del campo da cercare o scrivere
        ' Valo = vuoto per lettura, stringa valore da specificare per scrittura
        ' sFile = Nome file INI da esaminare.
        '         Se non specificato, viene ricercato prima nella cartella WINDOWS del profilo utente
        '         il file BSW.INI e, se non trovato, nell'unita' del TSE di Terminal Server
        ' sGruppo= Nome gruppo da esaminare. Se non specificato, e' "BSW"
        ' Viene tornato il valore seguito al nome sCampo specificato, se non trovato
        ' o se si e' verificato un errore di lettura, viene tornata stringa null
        '
        Public Function Ges_INI(
            ByVal sCampo As String,
            Optional ByVal Valo As String = "",
            Optional ByVal sFile As String = "",
            Optional ByVal sGruppo As String = "",
            Optional ByVal vbDefault As String = "") As String
            Dim Tipovoce As String = ""
            Dim NumberOfCharRead As Int32 = 0
            Dim strTerminalSessionName As String = Environment.GetEnvironmentVariable("SESSIONNAME")
            Ges_INI = ""
            ' Analizza ed imposta eventuali valori di default
            If sFile.Trim = "" Then ' se non indicato, cercare prima il file nella cartella WINDOWS del profilo utente
                Dim userProfilePath As String = Environment.GetEnvironmentVariable("USERPROFILE")
                Dim HomeSharePath As String = Environment.GetEnvironmentVariable("HOMESHARE")
                If userProfilePath IsNot Nothing Then
                    ' The file is searched under USERPROFILE, then under HOMESHARE. Each candidate
                    ' is kept only if the file actually exists there.
                    sFile = userProfilePath.Trim & "\WINDOWS\BSW.INI"
                Else
                    sFile = ""
                End If
                If Not System.IO.File.Exists(sFile) Then
                    ' Se non trovato, cercare sulle unita' del TSE
                    If HomeSharePath IsNot Nothing Then
                        sFile = HomeSharePath.Trim & "\WINDOWS\BSW.INI"
                    Else
                        sFile = ""
                    End If
                    If Not System.IO.File.Exists(sFile) Then
                        ' A bare file name with no path makes the profile API look for the file in
                        ' the Windows directory.
                        sFile = "BSW.INI" ' se non c'e' neanche nell'unita' del TSE, lascia ricerca a Windows
                    End If
                End If
            End If
            If sGruppo.Trim = "" Then 'se non indicato, mette di default
                sGruppo = "BSW"
            End If
            ' A blank or whitespace-only Valo always selects reading. This function therefore
            ' cannot write an empty value.
            If Valo.Trim = "" Then ' lettura / scrittura valore
                Tipovoce = "R"
            Else
                Tipovoce = "W"
            End If
            ' This check runs after the defaults are set, so a missing field name still leaves
            ' sFile and sGruppo changed. Nothing is read or written in that case.
            If sCampo.Trim = "" Then ' Neanche il campo di cui ricercare o scrivere il valore e' specificato
                MsgBox("Nome Campo di Ricerca NON Specificato", MsgBoxStyle.Critical)
                Ges_INI = ""
            Else
                If Tipovoce = "R" Then ' Se lettura valore
                    ' The API returns the number of characters copied, without the terminating
                    ' null. With this 255-character buffer, a longer value comes back cut to 254
                    ' characters.
                    Dim returnString As String = New [String](" "c, 255)
                    NumberOfCharRead = GetPrivateProfileString(sGruppo, sCampo, "", returnString, returnString.Length, sFile)
                    ' Any nonzero count counts as success through implicit conversion to Boolean.
                    ' A key that exists but is empty also returns 0, so it is handled like a
                    ' missing key and gets vbDefault.
                    If NumberOfCharRead Then ' Avvenuta lettura correttamente
                        Ges_INI = returnString.Substring(0, NumberOfCharRead)
                    Else
                        If vbDefault.Trim = "" Then
                            Ges_INI = ""
                        Else
                            ' The default is returned trimmed. A value read from the file is
                            ' returned exactly as the API copied it.
                            Ges_INI = vbDefault.Trim
                        End If
                    End If
                End If
                If Tipovoce = "W" Then 'scrittura valore
                    NumberOfCharRead = WritePrivateProfileString(sGruppo, sCampo, Valo, sFile)
                    ' A nonzero result means the write succeeded. On failure the user sees a modal
                    ' message box and the caller gets "".
                    If NumberOfCharRead Then ' Avvenuta scrittura correttamente
                        Ges_INI = Valo
                    Else
                        MsgBox("Errore scrittura su file " & sFile, MsgBoxStyle.Critical)
                        Ges_INI = ""
                    End If
                End If
            End If
        End Function

    End Class
End Namespace
