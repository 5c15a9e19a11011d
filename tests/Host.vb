<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the host application does for the tests: sets up a project with the stations T1-T6 and P1-P6,
''' starts the data-service stand-in on a loopback port and points the library's URLs at it.
''' </summary>
Public Module Host
    Private ReadOnly StationNames As String() = {"T1", "T2", "T3", "T4", "T5", "T6", "P1", "P2", "P3", "P4", "P5", "P6"}
    Public ReadOnly Project As Project.ProjectInfo = SetUpProject()
    Public ReadOnly ServicePort As Integer = StartDataService()
    Private _barcodeCount As Integer = 0

    Private Function SetUpProject() As Project.ProjectInfo
        Dim setUp As New Project.ProjectInfo(7, "ProductEntryTests")
        For order = 1 To StationNames.Length
            setUp.Station.Add(New Station.ProcessStation With {.Name = StationNames(order - 1), .Description = $"{StationNames(order - 1)} description", .SnListOrder = order, .ParentProject = setUp})
        Next
        Return setUp
    End Function

    Private Function StartDataService() As Integer
        Dim port = FreePort()
        Call New DataService.DataServiceHost(port, "YOUR_API_PASSWORD").Start()
        Return port
    End Function

    Public Function FreePort() As Integer
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    ''' <summary>A ProcessControlAPI as the host creates it, for an application at station T4.</summary>
    Public Function NewApi() As ProcessControlAPI
        WebRequest.DefaultWebProxy = New WebProxy($"http://127.0.0.1:{ServicePort}")
        Dim app As New UtsAppForm With {.ProcessStation = Project.Station(3)}
        app.Account.UserId = "1"
        app.Account.UserName = "operator"
        Return New ProcessControlAPI(app)
    End Function

    Public Function NewBarcode() As String
        Return $"SN{Interlocked.Increment(_barcodeCount):D6}"
    End Function

    ''' <summary>Waits until the background thread has put a queue node that isDone picks into g_API_Queue_ResultList.</summary>
    Public Function WaitForNode(ByVal api As ProcessControlAPI, ByVal isDone As Func(Of QueueNode, Boolean)) As QueueNode
        Dim deadline = DateTime.Now.AddSeconds(20)
        While DateTime.Now < deadline
            Dim node = api.g_API_Queue_ResultList.ToArray().FirstOrDefault(isDone)
            If node IsNot Nothing Then Return node
            Thread.Sleep(20)
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs an action, closing each message box that it shows (Windows Forms' MessageBox under Mono),
    ''' and gives the texts of those boxes.
    ''' </summary>
    Public Function MessagesOf(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim closed As New HashSet(Of Form)
        Dim running = True
        Dim watcher As New Thread(
            Sub()
                While Volatile.Read(running)
                    Try
                        For Each box In Application.OpenForms.Cast(Of Form).ToArray()
                            If box.GetType().Name = "MessageBoxForm" AndAlso box.IsHandleCreated AndAlso closed.Add(box) Then
                                texts.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
                                box.BeginInvoke(New MethodInvoker(AddressOf box.Close))
                            End If
                        Next
                    Catch ex As InvalidOperationException
                    End Try
                    Thread.Sleep(20)
                End While
            End Sub) With {.IsBackground = True}
        watcher.Start()
        action()
        Volatile.Write(running, False)
        watcher.Join()
        Return texts
    End Function
End Module
