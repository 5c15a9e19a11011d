''' <summary>Station results and the station checks, with descriptions from the host's project.</summary>
Public Class StationCheckTests
    Private ReadOnly ProjectId As String = Host.Project.Index.ToString()
    ''' <summary>
    ''' NewApi puts the application at Project.Station(3), which is T4, the fourth station.
    ''' </summary>
    Private ReadOnly _api As ProcessControlAPI = NewApi()

    ''' <summary>A product whose row holds these columns, given as name, value, name, value...</summary>
    Private Function Product(ParamArray columns As String()) As String
        Dim sn = NewBarcode()
        Dim row As New Dictionary(Of String, String) From {{"Barcode", sn}}
        ' The columns come in name and value pairs; an odd count makes columns(i + 1) run past the
        ' end and throw.
        For i = 0 To columns.Length - 1 Step 2
            row(columns(i)) = columns(i + 1)
        Next
        _api.API_Combind_Sn_Info("Barcode", ProjectId, row)
        Return sn
    End Function

    <Fact>
    Public Sub SetStationflagRecordsTheResultAndTimeThroughTheQueue()
        Dim sn = Product()
        _api.SetStationflag(2, sn, "1")
        ' The node is picked by its Barcode entry; nodes without a g_QueueDic are skipped so that
        ' the lookup cannot fail on them.
        Assert.NotNull(WaitForNode(_api, Function(n) n.g_QueueDic IsNot Nothing AndAlso n.g_QueueDic("Barcode") = sn))

        Dim row = _api.API_Get_Sn_Info(sn, ProjectId).data
        Assert.Equal("1", row("RESULT2"))
        ' SetStationflag(2, ...) is expected to write the result to RESULT2 and the current time
        ' to S2.
        Assert.True(DateTime.Now - DateTime.Parse(row("S2")) < TimeSpan.FromMinutes(1))
    End Sub

    <Fact>
    Public Sub FrontStationByOrderNeedsThePreviousStationPassed()
        Dim passed = Product("RESULT2", "1")
        Dim failed = Product("RESULT2", "0")
        Dim untested = Product("RESULT1", "1")
        Dim results As Boolean() = Nothing
        Dim messages = MessagesOf(Sub() results = {_api.IsFrontStation(1, untested), _api.IsFrontStation(3, passed), _api.IsFrontStation(3, failed), _api.IsFrontStation(3, untested)})

        ' Station 1 has no station before it, so the check passes. For station 3, RESULT2 must be
        ' "1", and both "0" and a missing column fail.
        Assert.Equal({True, True, False, False}, results)
        ' Both failures name T2, the station at order 2. Checks by order put no space before the
        ' text and end it with vbCrLf.
        Assert.Equal({"T2:T2 description未测试." & vbCrLf, "T2:T2 description未测试." & vbCrLf}, messages)
    End Sub

    <Fact>
    Public Sub FrontStationByNameLooksAtTheResultOfTheStationBefore()
        Dim untested = Product("RESULT1", "1", "RESULT6", "1")
        Dim failedT6 = Product("RESULT2", "1", "RESULT6", "0")
        Dim results As Boolean() = Nothing
        Dim messages = MessagesOf(Sub() results = {_api.IsFrontStation("T3", untested), _api.IsFrontStation("P1", untested), _api.IsFrontStation("P1", failedT6)})

        ' P1 is at order 7, so the station before it is T6, at order 6. The product passes there
        ' with RESULT6 "1" and fails with "0".
        Assert.Equal({False, True, False}, results)
        ' Checks by name put a space before the text and add no line break.
        Assert.Equal({"T2:T2 description 未测试.", "T6:T6 description 未测试."}, messages)
    End Sub

    <Fact>
    Public Sub AllStationsByOrderListsEveryStationNotPassed()
        Dim partly = Product("RESULT1", "1", "RESULT2", "0")
        Dim passed = Product("RESULT1", "1", "RESULT2", "1", "RESULT3", "1")
        Dim results As Boolean() = Nothing
        Dim messages = MessagesOf(Sub() results = {_api.IsALLStation(4, partly), _api.IsALLStation(4, passed)})

        Assert.Equal({False, True}, results)
        ' For station 4, stations 1 to 3 are checked. T2 failed and T3 has no column, so one box
        ' lists both, each ending with vbCrLf.
        Assert.Equal({"T2:T2 description未测试." & vbCrLf & "T3:T3 description未测试." & vbCrLf}, messages)
    End Sub

    <Fact>
    Public Sub AllStationsByNameListsEveryStationNotPassed()
        Dim partly = Product("RESULT1", "1", "RESULT2", "0")
        Dim results As Boolean() = Nothing
        Dim messages = MessagesOf(Sub() results = {_api.IsALLStation("T4", partly), _api.IsALLStation("T1", partly)})

        ' T1 has no station before it, so the same product passes that check.
        Assert.Equal({False, True}, results)
        Assert.Equal({"T2:T2 description 未测试." & vbCrLf & "T3:T3 description 未测试." & vbCrLf}, messages)
    End Sub

    <Fact>
    Public Sub ChecksByOrderOfAnUnknownProductTellTheOperator()
        Dim results As Boolean() = Nothing
        Dim messages = MessagesOf(Sub() results = {_api.IsFrontStation(3, NewBarcode()), _api.IsALLStation(3, NewBarcode())})

        Assert.Equal({False, False}, results)
        ' Neither barcode has a row, so each check shows the no-record message once and returns
        ' False.
        Assert.Equal({"未获取到该产品测试信息，请联系开发者", "未获取到该产品测试信息，请联系开发者"}, messages)
    End Sub
End Class
