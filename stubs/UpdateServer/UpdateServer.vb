' Stand-in for the update server (http://updates.example/update/), which is not here.
' Serves the files of a folder over HTTP at the port it is given, and answers 404 for a file it lacks.
' A run points the starter at it with the http_proxy setting.
' Usage: mono UpdateServer.exe FOLDER PORT
Imports System.IO
Imports System.Net

Module UpdateServer

    Sub Main(args As String())
        Dim folder As String = Path.GetFullPath(args(0))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://+:" + args(1) + "/")
        listener.Start()
        Console.WriteLine("Serving " + folder + " at http://127.0.0.1:" + args(1) + "/")

        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim name As String = Path.GetFileName(Uri.UnescapeDataString(context.Request.Url.AbsolutePath))
            Dim filePath As String = Path.Combine(folder, name)
            If File.Exists(filePath) Then
                Dim data As Byte() = File.ReadAllBytes(filePath)
                context.Response.ContentLength64 = data.Length
                context.Response.OutputStream.Write(data, 0, data.Length)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        Loop
    End Sub

End Module
