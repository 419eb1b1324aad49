' Composes and sends one HTML email by wrapping a MailMessage and an SmtpClient. Both constructors
' create the two objects, the properties and Add methods fill the message, and Send hands it to
' the client. Dispose releases the message and the client together.
Imports System.Net.Mail

Namespace Mail
<Obsolete("Utilizzare la classe LanroNor.AppFX.Mail.SmtpMail")>
Public NotInheritable Class SmtpMail
    Implements IDisposable

    Private _MailDoc As MailMessage = Nothing
    Private _Client As SmtpClient = Nothing

    ''' <summary>
    ''' The port stays at the SmtpClient default. When useDefaultCredentials is False, no
    ''' credentials are set.
    ''' </summary>
    Public Sub New(ByVal host As String, _
                   ByVal useDefaultCredentials As Boolean)

        _MailDoc = New MailMessage()
        _MailDoc.IsBodyHtml = True

        _Client = New SmtpClient(host)
        _Client.UseDefaultCredentials = useDefaultCredentials
    End Sub

    Public Sub New(ByVal host As String, _
                   ByVal userName As String, _
                   ByVal password As String, _
                   ByVal port As Integer)

        ' Documento (corpo) email
        _MailDoc = New MailMessage()
        ' Corpo email in HTML
        _MailDoc.IsBodyHtml = True

        _Client = New SmtpClient(host)
        _Client.UseDefaultCredentials = False
        _Client.Port = port
        _Client.Credentials = New Net.NetworkCredential(userName, password)

    End Sub

    Public WriteOnly Property Subject() As String
        Set(ByVal Value As String)
            _MailDoc.Subject = Value
        End Set
    End Property

    Public WriteOnly Property From() As String
        Set(ByVal Value As String)
            ' The MailAddress constructor rejects a malformed address here, at assignment, rather
            ' than later at Send.
            _MailDoc.From = New MailAddress(Value)
        End Set
    End Property

    Public Sub AddRecipient(ByVal recipient As String)
        _MailDoc.To.Add(recipient)
    End Sub

    Public Sub AddCCRecipient(ByVal ccRecipient As String)
        _MailDoc.CC.Add(ccRecipient)
    End Sub

    Public Sub AddBccRecipient(ByVal bccRecipient As String)
        _MailDoc.Bcc.Add(bccRecipient)
    End Sub

    Public Sub AddAttachment(ByVal fileName As String)
        Dim attachment As Attachment = New Attachment(fileName)
        ' The attachment is released when the message is disposed in Dispose.
        _MailDoc.Attachments.Add(attachment)
    End Sub

    Public Property Body() As String
        Get
            Return _MailDoc.Body
        End Get
        Set(ByVal Value As String)
            _MailDoc.Body = Value
        End Set
    End Property

    Public Sub Send()

        Try
            _Client.Send(_MailDoc)
        Catch ex As Exception
            ' The new exception's message carries the full text and stack of the original error,
            ' which also stays available as InnerException.
            Throw New ApplicationException(ex.ToString, ex)
        End Try

    End Sub

#Region " IDisposable Support "

    Private disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Sub Dispose(ByVal disposing As Boolean)
        ' A repeated call finds the flag already set and skips disposal.
        If Not Me.disposedValue Then
            If disposing Then
                _MailDoc.Dispose()
                _Client.Dispose()
            End If
        End If
        ' The flag is set even when disposing is False, so any later call does nothing.
        Me.disposedValue = True
    End Sub

    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
