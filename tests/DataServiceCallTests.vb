''' <summary>The data-service calls and their queue, through ProcessControlAPI as a host creates it.</summary>
Public Class DataServiceCallTests
    Private ReadOnly ProjectId As String = Host.Project.Index.ToString()

    <Fact>
    Public Sub AllocatesOneColourBoxBarcodePerProductAndRefusesAWrongPassword()
        Dim api = NewApi()
        Dim first = NewBarcode()
        Dim firstBox = api.API_AllocationBarCode(first, ProjectId).Mars_ColorBox_BarCode
        Dim secondBox = api.API_AllocationBarCode(NewBarcode(), ProjectId).Mars_ColorBox_BarCode

        Assert.False(String.IsNullOrEmpty(firstBox))
        Assert.NotEqual(firstBox, secondBox)
        ' Asking again for the same product finds the row that already holds a colour-box code, so
        ' the same code comes back and no new one is made.
        Assert.Equal(firstBox, api.API_AllocationBarCode(first, ProjectId).Mars_ColorBox_BarCode)
        Assert.Null(api.API_AllocationBarCode(NewBarcode(), ProjectId, pwd:="wrong"))
    End Sub

    <Fact>
    Public Sub RecordsAColumnThatReadsBackAndGivesNothingForAnUnknownBarcode()
        Dim api = NewApi()
        Dim sn = NewBarcode()
        Dim written = api.API_Combind_Sn_Info("Barcode", ProjectId, New Dictionary(Of String, String) From {{"Barcode", sn}, {"Mars_UnitWeigth", "1.25"}})

        Assert.Equal("1.25", written.data("Mars_UnitWeigth"))
        Assert.Equal("1.25", api.API_Get_Sn_Info(sn, ProjectId).data("Mars_UnitWeigth"))
        Assert.Null(api.API_Get_Sn_Info(NewBarcode(), ProjectId))
    End Sub

    <Fact>
    Public Sub QueuedCallsRunOnTheBackgroundThreadAndLandWithTheirResults()
        Dim api = NewApi()
        Dim sn = NewBarcode()
        Dim allocationId = api.API_Queue_AllocationBarCode(sn, ProjectId)
        Dim combindId = api.API_Queue_Combind_Sn_Info("Barcode", ProjectId, New Dictionary(Of String, String) From {{"Barcode", sn}, {"Label_Print_Cnt", "2"}})
        Dim getId = api.API_Queue_Get_Sn_Info(sn, ProjectId)

        ' Each test gets a new ProcessControlAPI from NewApi, and the test expects its queue IDs
        ' to start at 1 and follow the order of the calls.
        Assert.Equal({1, 2, 3}, {allocationId, combindId, getId})
        ' WaitForNode gives Nothing after 20 seconds, and reading g_ResultObject from Nothing then
        ' throws, which fails the test.
        Dim allocated = CType(WaitForNode(api, Function(n) n.g_QueueID = allocationId).g_ResultObject, AllocationAPI)
        Assert.False(String.IsNullOrEmpty(allocated.Mars_ColorBox_BarCode))
        Assert.Equal("2", CType(WaitForNode(api, Function(n) n.g_QueueID = combindId).g_ResultObject, CombindSnInfo).data("Label_Print_Cnt"))
        Dim read = CType(WaitForNode(api, Function(n) n.g_QueueID = getId).g_ResultObject, CombindSnInfo)
        ' All three calls address the row with Barcode sn, so the read gives back the code stored
        ' by the allocation only if the queued calls ran in order.
        Assert.Equal(allocated.Mars_ColorBox_BarCode, read.data("Mars_ColorBox_BarCode"))
    End Sub

    <Fact>
    Public Sub ACallQueuedWhileTheThreadClosesStillRuns()
        Dim api = NewApi()
        Dim sn = NewBarcode()
        Dim gate As New ClosingGate
        Dim consoleOut = Console.Out
        Console.SetOut(gate)
        Try
            api.API_Queue_AllocationBarCode(sn, ProjectId)
            ' Waits up to 20 seconds for the background thread to write its closing line, where
            ' the gate holds it.
            Assert.True(gate.Reached.Wait(20000))
            ' This call is queued while the thread is held after its closing line, before it has
            ' finished.
            Dim getId = api.API_Queue_Get_Sn_Info(sn, ProjectId)
            gate.Release.Set()
            ' Once the gate is released, the test expects the call queued during the close to be
            ' run anyway and its node to appear.
            Assert.NotNull(WaitForNode(api, Function(n) n.g_QueueID = getId))
        Finally
            ' Console.Out is restored in Finally so that later tests write to the real console
            ' again.
            Console.SetOut(consoleOut)
        End Try
    End Sub

    ''' <summary>Holds the first background thread that starts after it is set as Console.Out at its closing line, until Release.</summary>
    Private Class ClosingGate
        Inherits IO.StringWriter
        Public ReadOnly Reached As New ManualResetEventSlim
        Public ReadOnly Release As New ManualResetEventSlim
        Private _worker As Thread

        Public Overrides Sub WriteLine(ByVal value As String)
            ' CompareExchange keeps only the first thread that writes the start line, so any
            ' thread started later is never held.
            If value.Contains("线程开始") Then Interlocked.CompareExchange(_worker, Thread.CurrentThread, Nothing)
            If value.Contains("线程关闭") AndAlso Thread.CurrentThread Is _worker Then
                Reached.Set()
                Release.Wait()
            End If
        End Sub
    End Class

    <Fact>
    Public Sub AnUnreachableServiceShowsTheNetworkErrorAndGivesNothing()
        Dim api = NewApi()
        ' The port was just found free and nothing listens on it, so the request through this
        ' proxy cannot connect.
        WebRequest.DefaultWebProxy = New WebProxy($"http://127.0.0.1:{FreePort()}")
        Dim result As Object = "not called"
        Dim messages = MessagesOf(Sub() result = api.API_Get_Sn_Info(NewBarcode(), ProjectId))

        Assert.Null(result)
        ' Exactly one message box is expected, and its text must begin with the network-error
        ' prefix.
        Assert.StartsWith("网络API调用错误", Assert.Single(messages))
    End Sub
End Class
