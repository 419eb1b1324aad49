Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports LanroNor.Mail
Imports Xunit

#Disable Warning BC40000 ' SmtpMail is marked Obsolete in favour of the framework's class
''' <summary>
''' Each test starts its own SMTP server on a free local port, sends through SmtpMail and reads the
''' stored message back from disk.
''' </summary>
Public Class MailTests
    Implements IDisposable

    Private ReadOnly folder As String = TestFiles.NewFolder
    Private ReadOnly mailDir As String = Path.Combine(folder, "Maildir")
    ''' <summary>
    ''' Binding to port 0 lets the system choose a free port, and stopping the listener frees it for
    ''' the server. Another process could still take the port in between.
    ''' </summary>
    Private ReadOnly port As Integer = FreePort()
    Private ReadOnly server As Process

    ''' <summary>Debian's python3-aiosmtpd on 127.0.0.1, writing each mail it receives into mailDir.</summary>
    Public Sub New()
        ' The Mailbox handler stores each message in a Maildir at mailDir, so new messages land in
        ' its "new" folder.
        server = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" & port & " -c aiosmtpd.handlers.Mailbox " & mailDir) With {.UseShellExecute = False})
        ' This waits up to 100 tries of 100 ms, about 10 seconds, for the server to accept a
        ' connection. If it never does, the constructor returns anyway and the test fails when it
        ' sends.
        For attempt As Integer = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", port)
                End Using
                Return
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waiting after Kill makes sure the server has ended before the next test starts its own.
        server.Kill()
        server.WaitForExit()
    End Sub

    Private Function Received() As String
        ' Single requires exactly one received message.
        Return File.ReadAllText(Directory.GetFiles(Path.Combine(mailDir, "new")).Single)
    End Function

    <Fact>
    Public Sub SmtpMail_HostUserPasswordPort_SendsEverythingSetOnIt()
        Dim attachment As String = Path.Combine(folder, "fattura.txt")
        File.WriteAllText(attachment, "Fattura 12/2026")
        Using mail As New SmtpMail("127.0.0.1", "utente", "segreta", port)
            mail.Subject = "Sollecito di pagamento"
            mail.From = "amministrazione@example.com"
            mail.AddRecipient("cliente@example.com")
            mail.AddCCRecipient("agente@example.com")
            mail.AddBccRecipient("archivio@example.com")
            mail.AddAttachment(attachment)
            mail.Body = "<p>Gentile cliente, <b>la fattura</b> risulta da saldare.</p>"
            mail.Send()
        End Using

        Dim message As String = Received()
        Assert.Contains("Subject: Sollecito di pagamento", message)
        Assert.Contains("From: amministrazione@example.com", message)
        Assert.Contains("To: cliente@example.com", message)
        Assert.Contains("Cc: agente@example.com", message)
        ' The Bcc address must not show as a header. aiosmtpd's X-RcptTo header lists every RCPT
        ' TO address, which proves all three recipients were still sent to.
        Assert.DoesNotContain("Bcc:", message)
        Assert.Contains("X-RcptTo: cliente@example.com, agente@example.com, archivio@example.com", message)
        Assert.Contains("text/html", message)
        Assert.Contains("<b>la fattura</b>", message)
        Assert.Contains("fattura.txt", message)
        ' The attachment travels base64-encoded, so the test looks for the base64 form of its
        ' text.
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("Fattura 12/2026")), message)
    End Sub

    <Fact>
    Public Sub SmtpMail_HostWithoutDefaultCredentials_SendsOnTheClientsPort()
        Using mail As New SmtpMail("127.0.0.1", False)
            ' This constructor leaves SmtpClient's own port (25): the test points it at its server.
            Dim client = CType(GetType(SmtpMail).GetField("_Client", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(mail), System.Net.Mail.SmtpClient)
            Assert.Equal(25, client.Port)
            client.Port = port
            mail.Subject = "Avviso"
            mail.From = "amministrazione@example.com"
            ' One comma-separated string becomes two recipients, as X-RcptTo shows.
            mail.AddRecipient("cliente@example.com,socio@example.com")
            mail.Body = "<p>Avviso</p>"
            mail.Send()
        End Using

        Dim message As String = Received()
        Assert.Contains("Subject: Avviso", message)
        Assert.Contains("X-RcptTo: cliente@example.com, socio@example.com", message)
    End Sub

    <Fact>
    Public Sub SmtpMail_ServerNotListening_ThrowsApplicationExceptionWithTheSmtpException()
        ' A freshly freed port has no server listening, so the connection fails.
        Using mail As New SmtpMail("127.0.0.1", "utente", "segreta", FreePort())
            mail.From = "amministrazione@example.com"
            mail.AddRecipient("cliente@example.com")

            Dim fault = Assert.Throws(Of ApplicationException)(Sub() mail.Send())

            ' Send lets no SmtpException out directly: it wraps it in an ApplicationException.
            Assert.IsType(Of System.Net.Mail.SmtpException)(fault.InnerException)
        End Using
    End Sub
End Class
