' The host's part, and no more: a project of three stations, an application at the third one,
' and the library's calls for one product barcode (the first argument).
Public Module Program
    Public Sub Main(ByVal args As String())
        Dim barcode = args(0)
        Dim project As New Project.ProjectInfo(1, "Example project")
        For order = 1 To 3
            project.Station.Add(New Station.ProcessStation With {.Name = $"T{order}", .Description = $"station {order}", .SnListOrder = order, .ParentProject = project})
        Next
        Dim app As New UtsAppForm With {.ProcessStation = project.Station(2)}
        app.Account.UserId = "1"
        app.Account.UserName = "operator"
        Dim api As New AUTS_ProductEntry.ProcessControlAPI(app)

        Console.WriteLine($"Colour-box barcode: {api.API_AllocationBarCode(barcode, project.Index.ToString()).Mars_ColorBox_BarCode}")
        api.SetStationflag(1, barcode, "1")
        While api.g_API_Queue_ResultList.Count = 0
            Threading.Thread.Sleep(20)
        End While
        Console.WriteLine($"IsFrontStation(2): {api.IsFrontStation(2, barcode)}")
        Console.WriteLine($"IsALLStation(3): {api.IsALLStation(3, barcode)}")
    End Sub
End Module
