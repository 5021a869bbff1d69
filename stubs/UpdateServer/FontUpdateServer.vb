''' <summary>
''' Stand-in for the font update server: serves the package files of one folder over HTTP on
''' 127.0.0.1 and answers 404 for anything else. Start: UpdateServer folder [port] (default 8765),
''' then point the registry value updateServer under HKCU\Software\Midanor at http://127.0.0.1:port.
''' </summary>
Public Class FontUpdateServer
    Private ReadOnly listener As New HttpListener()
    Private ReadOnly folder As String

    Public Sub New(ByVal packageFolder As String, ByVal port As Integer)
        folder = Path.GetFullPath(packageFolder)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
    End Sub

    Public Sub Start()
        listener.Start()
        listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Public Sub [Stop]()
        listener.Close()
    End Sub

    Private Sub Answer(ByVal result As IAsyncResult)
        Dim context As HttpListenerContext
        Try
            context = listener.EndGetContext(result)
            listener.BeginGetContext(AddressOf Answer, Nothing)
        Catch
            Return
        End Try
        Dim fileName As String = Path.GetFileName(Uri.UnescapeDataString(context.Request.Url.AbsolutePath))
        Dim packageFile As String = Path.Combine(folder, fileName)
        Using response As HttpListenerResponse = context.Response
            If fileName.Length > 0 AndAlso File.Exists(packageFile) Then
                Dim data As Byte() = File.ReadAllBytes(packageFile)
                response.ContentType = "application/zip"
                response.ContentLength64 = data.Length
                response.OutputStream.Write(data, 0, data.Length)
            Else
                response.StatusCode = 404
            End If
        End Using
        Console.WriteLine(context.Response.StatusCode & " " & fileName)
    End Sub

    Public Shared Sub Main(ByVal args As String())
        Dim server As New FontUpdateServer(args(0), If(args.Length > 1, CInt(args(1)), 8765))
        server.Start()
        Console.WriteLine("Serving " & server.folder & "; Enter stops.")
        If Console.ReadLine() Is Nothing Then Threading.Thread.Sleep(Threading.Timeout.Infinite)
        server.Stop()
    End Sub
End Class
