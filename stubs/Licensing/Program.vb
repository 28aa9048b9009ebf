' Stand-in for the licensing server (http://licensing.example/api/PT/...). The program reaches it
' through the http_proxy setting. /Ping answers that the server is up; /ExpDate always refuses: it
' gives no expiry date for any activation key.
' Usage: LicensingStandIn.exe [--port 8085]
Imports System
Imports System.Net
Imports System.Text

Module Program
    Function Main(args As String()) As Integer
        Dim port As Integer = 8085
        If args.Length >= 2 AndAlso args(0) = "--port" Then port = Integer.Parse(args(1))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://+:" & port & "/")
        listener.Start()
        Console.WriteLine("Licensing stand-in listening on port " & port)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim path As String = context.Request.Url.AbsolutePath.ToLowerInvariant()
            Dim body As String
            If path.EndsWith("/api/pt/ping") Then
                body = "{""result"":""true""}"
            ElseIf path.EndsWith("/api/pt/expdate") Then
                body = "{""result"":""""}"
            Else
                context.Response.StatusCode = 404
                body = "{}"
            End If
            Dim data As Byte() = Encoding.UTF8.GetBytes(body)
            context.Response.ContentType = "application/json"
            context.Response.ContentLength64 = data.Length
            context.Response.OutputStream.Write(data, 0, data.Length)
            context.Response.Close()
        Loop
    End Function
End Module
