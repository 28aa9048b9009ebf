' Stand-in for the outside SMTP server (smtp.sendgrid.net) that the e-mail notices go to. It offers
' STARTTLS with the certificate given on its command line, takes any AUTH LOGIN or PLAIN login, and
' writes each message it receives to the mail folder as a .eml file.
' Usage: SmtpStandIn.exe --cert FILE.pfx --mail FOLDER [--port 587]
Imports System
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

Module Program
    Private certificate As X509Certificate2
    Private mailFolder As String = "mail"

    Function Main(args As String()) As Integer
        Dim port As Integer = 587
        For i As Integer = 0 To args.Length - 2
            Select Case args(i)
                Case "--cert" : certificate = New X509Certificate2(args(i + 1), "")
                Case "--mail" : mailFolder = args(i + 1)
                Case "--port" : port = Integer.Parse(args(i + 1))
            End Select
        Next
        Directory.CreateDirectory(mailFolder)
        Dim listener As New TcpListener(IPAddress.Any, port)
        listener.Start()
        Console.WriteLine("SMTP stand-in listening on port " & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client))
            t.IsBackground = True
            t.Start()
        Loop
    End Function

    Private Sub Serve(client As TcpClient)
        Try
            Dim stream As Stream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim writer As New StreamWriter(stream, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
            writer.WriteLine("220 smtp stand-in ready")
            Dim secure As Boolean = False
            Dim from As String = ""
            Dim recipients As New List(Of String)
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Dim verb As String = line.Split(" "c)(0).ToUpperInvariant()
                Select Case verb
                    Case "EHLO", "HELO"
                        writer.WriteLine("250-smtp stand-in")
                        If Not secure AndAlso certificate IsNot Nothing Then writer.WriteLine("250-STARTTLS")
                        writer.WriteLine("250 AUTH LOGIN PLAIN")
                    Case "STARTTLS"
                        writer.WriteLine("220 ready to start TLS")
                        Dim ssl As New SslStream(stream, False)
                        ssl.AuthenticateAsServer(certificate, False, SslProtocols.Tls12 Or SslProtocols.Tls11 Or SslProtocols.Tls, False)
                        stream = ssl
                        reader = New StreamReader(stream, Encoding.ASCII)
                        writer = New StreamWriter(stream, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
                        secure = True
                    ' Every AUTH succeeds: the username and password lines are read and discarded,
                    ' and 235 follows whatever was sent, where a real server checks the login and
                    ' answers 535 when it is wrong.
                    Case "AUTH"
                        Dim parts As String() = line.Split(" "c)
                        If parts(1).ToUpperInvariant() = "LOGIN" Then
                            If parts.Length < 3 Then
                                writer.WriteLine("334 VXNlcm5hbWU6")
                                reader.ReadLine()
                            End If
                            writer.WriteLine("334 UGFzc3dvcmQ6")
                            reader.ReadLine()
                        ElseIf parts.Length < 3 Then
                            writer.WriteLine("334 ")
                            reader.ReadLine()
                        End If
                        writer.WriteLine("235 authenticated")
                    ' MAIL, RCPT and DATA are accepted in any order and without a prior AUTH, and
                    ' a DATA with no RCPT still writes a file, where a real server answers such
                    ' out-of-sequence commands with a 5xx error such as 503.
                    Case "MAIL"
                        from = line.Substring(line.IndexOf(":"c) + 1).Trim()
                        recipients.Clear()
                        writer.WriteLine("250 OK")
                    Case "RCPT"
                        recipients.Add(line.Substring(line.IndexOf(":"c) + 1).Trim())
                        writer.WriteLine("250 OK")
                    Case "DATA"
                        writer.WriteLine("354 end with <CRLF>.<CRLF>")
                        Dim body As New StringBuilder()
                        Do
                            Dim l As String = reader.ReadLine()
                            If l Is Nothing OrElse l = "." Then Exit Do
                            body.Append(If(l.StartsWith(".."), l.Substring(1), l)).Append(vbCrLf)
                        Loop
                        Dim name As String = Path.Combine(mailFolder, DateTime.Now.ToString("yyyyMMddHHmmssfff") & "-" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".eml")
                        File.WriteAllText(name, "X-Envelope-From: " & from & vbCrLf & "X-Envelope-To: " & String.Join(", ", recipients) & vbCrLf & body.ToString())
                        writer.WriteLine("250 OK queued")
                    Case "RSET", "NOOP"
                        writer.WriteLine("250 OK")
                    Case "QUIT"
                        writer.WriteLine("221 bye")
                        Exit Do
                    Case Else
                        writer.WriteLine("502 command not implemented")
                End Select
            Loop
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        Finally
            client.Close()
        End Try
    End Sub
End Module
