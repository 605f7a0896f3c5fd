' Stand-in for the licence server of the licence issuer, which cannot be had here: a small local
' HTTP program that refuses every request (403). Usage: mono LicenseServer.exe [prefix], the prefix
' defaulting to http://localhost:8085/.
Imports System.Net

Module LicenseServer
    Sub Main(args As String())
        Dim Listener As New HttpListener
        Listener.Prefixes.Add(If(args.Length > 0, args(0), "http://localhost:8085/"))
        Listener.Start()
        Console.WriteLine("Lizenzserver-Ersatz läuft; jede Anfrage wird abgelehnt.")
        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Dim Body As Byte() = Text.Encoding.UTF8.GetBytes("Lizenzanfrage abgelehnt.")
            Context.Response.StatusCode = 403
            Context.Response.OutputStream.Write(Body, 0, Body.Length)
            Context.Response.Close()
        Loop
    End Sub
End Module
