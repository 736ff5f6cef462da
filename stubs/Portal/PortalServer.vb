' Stand-in for the e-commerce portal: a small HTTP server on 127.0.0.1 that takes the program's
' Articolo/updateStock calls, stores and prints each stock update, and answers its portalResult.
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json.Linq

Public NotInheritable Class PortalServer
    Implements IDisposable

    Private ReadOnly _listener As New HttpListener()

    ''' <summary>
    ''' The stock updates received, in order.
    ''' </summary>
    Public ReadOnly Property Updates As New List(Of JObject)

    ''' <summary>
    ''' Usage: Portal PORT. Serves until the process is stopped.
    ''' </summary>
    Public Shared Sub Main(ByVal args() As String)
        Dim server As New PortalServer(Integer.Parse(args(0)))
        Console.WriteLine("Portal listening on http://127.0.0.1:{0}/", args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub New(ByVal port As Integer)
        _listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", port))
        _listener.Start()
        _listener.BeginGetContext(AddressOf OnRequest, Nothing)
    End Sub

    Private Sub OnRequest(ByVal result As IAsyncResult)
        Dim context As HttpListenerContext
        Try
            context = _listener.EndGetContext(result)
            _listener.BeginGetContext(AddressOf OnRequest, Nothing)
        Catch ex As Exception When TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is HttpListenerException
            Return
        End Try
        Dim reply As String = Answer(context.Request)
        context.Response.StatusCode = If(reply Is Nothing, 404, 200)
        context.Response.ContentType = "application/json"
        Using writer As New StreamWriter(context.Response.OutputStream)
            writer.Write(If(reply, String.Empty))
        End Using
    End Sub

    ''' <summary>
    ''' An update needs the article's GUID and its three stock figures; it is then stored and
    ''' answered OK, otherwise KO_DatiNonValidi. Any other path has no answer.
    ''' </summary>
    Private Function Answer(ByVal request As HttpListenerRequest) As String
        If request.HttpMethod <> "POST" OrElse request.Url.AbsolutePath <> "/Articolo/updateStock" Then Return Nothing
        Dim result As String = "KO_DatiNonValidi"
        Try
            Using reader As New StreamReader(request.InputStream)
                Dim update As JObject = JObject.Parse(reader.ReadToEnd())
                Dim id As Guid = Guid.Parse(CStr(update("idArticolo")))
                Dim stocks() As Decimal = {CDec(update("stock1")), CDec(update("stock2")), CDec(update("stockResiduo"))}
                SyncLock Updates
                    Updates.Add(update)
                End SyncLock
                Console.WriteLine("{0:s} updateStock {1}: stock1={2} stock2={3} stockResiduo={4}", DateTime.Now, id, stocks(0), stocks(1), stocks(2))
                result = "OK"
            End Using
        Catch ex As Exception When TypeOf ex Is Newtonsoft.Json.JsonException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException
        End Try
        Return New JObject(New JProperty("portalResult", result)).ToString(Newtonsoft.Json.Formatting.None)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub

End Class
