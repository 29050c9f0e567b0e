' Stand-in of the add-in's web server ("NextGen2 server"): an HttpListener on this machine that serves
' the files of its data folder (projects.xml, keynotes/<DBKey>.xml) and always refuses the licence
' request. Start it with the port as its argument: NextGen.exe 8087
Public Module Program
    Public Sub Main(ByVal args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8087)
        Dim listener = Start(port)
        Console.WriteLine("NextGen2 stand-in listening on http://localhost:" & port & "/")
        Serve(listener)
    End Sub

    Public ReadOnly Property DataFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")

    Public Function Start(ByVal port As Integer) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Prefixes.Add("http://localhost:" & port & "/")
        listener.Start()
        Return listener
    End Function

    ''' <summary>
    ''' Answers requests until the listener is stopped.
    ''' </summary>
    Public Sub Serve(ByVal listener As HttpListener)
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Dim relPath = Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart("/"c)
            Dim file = Path.Combine(DataFolder, relPath)
            If context.Request.HttpMethod = "POST" AndAlso relPath = "license" Then
                Reply(context, 403, "refused")
            ElseIf relPath = "" Then
                Reply(context, 200, "NextGen2 server")
            ElseIf IO.File.Exists(file) Then
                Reply(context, 200, IO.File.ReadAllText(file))
            Else
                Reply(context, 404, "not found")
            End If
        End While
    End Sub

    Private Sub Reply(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal body As String)
        Dim bytes = Text.Encoding.UTF8.GetBytes(body)
        context.Response.StatusCode = status
        context.Response.ContentType = If(body.StartsWith("<"), "text/xml", "text/plain")
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub
End Module
