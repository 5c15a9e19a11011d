' Stand-in for the data service at http://data-service.example/CommonApi/ (not the real one):
' serves AllocationBarcode, Combind_Sn_Info and Get_Sn_Info on a loopback port and keeps its
' records in memory, one table for each DBName and ProjectID, a row (column -> value) for each product barcode.
' Usage: DataService <port> [password]; point the client at it with http_proxy=http://127.0.0.1:<port>.

Public Module Program
    Public Sub Main(ByVal args As String())
        Dim service As New DataServiceHost(CInt(args(0)), If(args.Length > 1, args(1), "YOUR_API_PASSWORD"))
        service.Start()
        Console.WriteLine($"Data service stand-in listening on port {args(0)}")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module

Public Class DataServiceHost
    Private ReadOnly _listener As New HttpListener
    Private ReadOnly _password As String
    Private ReadOnly _tables As New Dictionary(Of String, List(Of Dictionary(Of String, String)))
    Private _lastColorBox As Integer = 0

    Public Sub New(ByVal port As Integer, ByVal password As String)
        _password = password
        _listener.Prefixes.Add($"http://*:{port}/")
    End Sub

    Public Sub Start()
        _listener.Start()
        Dim worker As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        worker.Start()
    End Sub

    Private Sub Serve()
        While _listener.IsListening
            Dim context = _listener.GetContext()
            Dim form As New Dictionary(Of String, String)
            Using reader As New IO.StreamReader(context.Request.InputStream)
                For Each pair In reader.ReadToEnd().Split("&"c)
                    Dim parts = pair.Split({"="c}, 2)
                    If parts.Length = 2 Then form(Uri.UnescapeDataString(parts(0))) = Uri.UnescapeDataString(parts(1).Replace("+", " "))
                Next
            End Using
            Dim reply = Answer(context.Request.Url.AbsolutePath, form)
            If reply Is Nothing Then
                context.Response.StatusCode = 404
                reply = New Dictionary(Of String, Object) From {{"Message", "Not found"}}
            End If
            Dim body = Text.Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(reply))
            context.Response.ContentType = "application/json; charset=utf-8"
            context.Response.ContentLength64 = body.Length
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        End While
    End Sub

    Private Function Answer(ByVal path As String, ByVal form As Dictionary(Of String, String)) As Dictionary(Of String, Object)
        Dim field = Function(name As String) If(form.ContainsKey(name), form(name), Nothing)
        Dim table = TableOf(field("DBName"), field("ProjectID"))
        Dim key = field("Key")
        Select Case path
            Case "/CommonApi/AllocationBarcode"
                If field("Pwd") <> _password Then Return Refusal("Status", "Wrong password")
                Dim row = FindOrAdd(table, "Barcode", field("Barcode"))
                If Not row.ContainsKey("Mars_ColorBox_BarCode") Then
                    _lastColorBox += 1
                    row("Mars_ColorBox_BarCode") = $"CB{_lastColorBox:D8}"
                End If
                Return New Dictionary(Of String, Object) From {{"Status", "true"}, {"Barcodeas", row("Barcode")}, {"Mars_ColorBox_BarCode", row("Mars_ColorBox_BarCode")}}
            Case "/CommonApi/Combind_Sn_Info"
                If field("Pwd") <> _password Then Return Refusal("State", "Wrong password")
                Dim data = If(field("JsonData") Is Nothing, Nothing, JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(field("JsonData")))
                If data Is Nothing OrElse key Is Nothing OrElse Not data.ContainsKey(key) Then Return Refusal("State", $"JsonData with the Key column {key} is required")
                Dim row = FindOrAdd(table, key, data(key))
                For Each column In data
                    row(column.Key) = column.Value
                Next
                Return New Dictionary(Of String, Object) From {{"State", "true"}, {"data", row}}
            Case "/CommonApi/Get_Sn_Info"
                If field("Pwd") <> _password Then Return Refusal("State", "Wrong password")
                Dim row = table.Find(Function(r) r.ContainsKey("Barcode") AndAlso r("Barcode") = key)
                If row Is Nothing Then Return Refusal("State", $"No record for barcode {key}")
                Return New Dictionary(Of String, Object) From {{"State", "true"}, {"data", row}}
        End Select
        Return Nothing
    End Function

    Private Function TableOf(ByVal dbName As String, ByVal projectId As String) As List(Of Dictionary(Of String, String))
        Dim name = $"{dbName}/{projectId}"
        If Not _tables.ContainsKey(name) Then _tables(name) = New List(Of Dictionary(Of String, String))
        Return _tables(name)
    End Function

    Private Shared Function FindOrAdd(ByVal table As List(Of Dictionary(Of String, String)), ByVal column As String, ByVal value As String) As Dictionary(Of String, String)
        Dim row = table.Find(Function(r) r.ContainsKey(column) AndAlso r(column) = value)
        If row Is Nothing Then
            row = New Dictionary(Of String, String) From {{column, value}}
            table.Add(row)
        End If
        Return row
    End Function

    Private Shared Function Refusal(ByVal statusField As String, ByVal message As String) As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {{statusField, "false"}, {"Message", message}}
    End Function
End Class
