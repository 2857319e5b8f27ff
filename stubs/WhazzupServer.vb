' Stand-in for the network's whazzup server, which cannot be had here. It listens on 127.0.0.1 at
' the port given on its command line and answers each request with the content of the whazzup JSON
' file named there, read anew each time so that an edited file shows on the next download.
' Usage: mono WhazzupServer.exe PORT FILE.json ; the URL to type is http://127.0.0.1:PORT/
Module WhazzupServer

    Function Main(args As String()) As Integer
        If args.Length <> 2 Then
            Console.WriteLine("usage: mono WhazzupServer.exe PORT FILE.json")
            Return 2
        End If
        Dim listener As New Net.HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Serving " & args(1) & " at http://127.0.0.1:" & args(0) & "/")
        Do
            Dim context As Net.HttpListenerContext = listener.GetContext()
            Dim body As Byte() = IO.File.ReadAllBytes(args(1))
            context.Response.ContentType = "application/json"
            context.Response.ContentLength64 = body.Length
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
            Console.WriteLine(Format(Now, "HH:mm:ss") & " " & context.Request.HttpMethod & " " & context.Request.Url.PathAndQuery & " -> " & body.Length & " bytes")
        Loop
    End Function

End Module
