' Talks to a remote data service by form-encoded HTTP POST for three operations: allocating a
' barcode, writing combined SN fields and reading SN fields. Each is offered as a blocking call
' and as a queued call. Queued calls fill a QueueNode with a rolling ID, push it onto a
' synchronized queue and ensure one worker thread is running. The worker runs the matching
' blocking call, stores the result on the node and appends it to a shared result list. The station
' checks read a product's record, treat RESULTn as the nth station's outcome and report untested
' stations; SetStationflag writes one outcome back through the queue.
Imports System.Threading
Imports Newtonsoft.Json

Public Class ProcessControlAPI

    ''' <summary>
    ''' Holds pending requests as QueueNode objects. It is created through Queue.Synchronized, so
    ''' each Enqueue, Dequeue and Count takes the lock on SyncRoot. The worker and IsOprnThread also
    ''' lock SyncRoot explicitly, so the empty-queue test and the restart decision cannot
    ''' interleave.
    ''' </summary>
    Public g_API_Queue_List As Queue
    ''' <summary>
    ''' Holds the nodes the worker has finished, appended in completion order with g_ResultObject
    ''' already assigned. A node whose call failed is still appended, with g_ResultObject set to
    ''' Nothing. The ID returned by the API_Queue_ functions is what ties an entry here back to its
    ''' request.
    ''' </summary>
    Public g_API_Queue_ResultList As List(Of QueueNode)
    ''' <summary>
    ''' Holds the last ID handed out by AutoIncrement; it starts at 0 so the first queued request
    ''' gets 1.
    ''' </summary>
    Private g_API_index As Integer = 0
    ''' <summary>
    ''' The worker sets this to True, under the queue lock, at the moment it finds the queue empty
    ''' and decides to leave its loop. IsOprnThread reads it to tell a thread that is alive but
    ''' already exiting from one that will still pick up new work.
    ''' </summary>
    Private g_ThreadClosing As Boolean = False

    ''' <summary>
    ''' Host application form; supplies the current project's index, sent as ProjectID, and the
    ''' project name and account used to build project objects for station descriptions.
    ''' </summary>
    Private _utsApp As UTS_Core.UTSModule.UtsAppForm
    ''' <summary>
    ''' The worker thread running APIRuning. IsOprnThread replaces it with a new Thread object
    ''' whenever a new worker is needed, because a thread that has run cannot be started again.
    ''' </summary>
    Private g_Thread As Thread
    ''' <summary>
    ''' Selects which blocking call the worker runs for a node; each API_Queue_ function sets the
    ''' matching value.
    ''' </summary>
    Public Enum API_Type
        Allocation
        CombindSnInfo
        GetSnInfo
    End Enum

    ''' <summary>
    ''' Creates the worker thread object but does not start it. The first queued request starts a
    ''' worker through IsOprnThread, since an unstarted thread reports IsAlive as False.
    ''' </summary>
    Public Sub New(ByVal utsApp As UTS_Core.UTSModule.UtsAppForm)
        _utsApp = utsApp
        g_API_Queue_List = Queue.Synchronized(New Queue)
        g_API_Queue_ResultList = New List(Of QueueNode)
        g_Thread = New Thread(AddressOf APIRuning)

    End Sub

    ''' <summary>
    ''' 开启/关闭队列线程
    ''' </summary>
    ''' <param name="Isopen"></param>
    ''' <remarks></remarks>
    Public Sub IsOprnThread(ByVal Isopen As Boolean)
        ' Opening runs under the same lock the worker takes for its empty check. Each API_Queue_
        ' function enqueues first and calls this afterwards, so one of two cases holds. Either the
        ' worker has not yet tested the queue and will find the new node, or it has already set
        ' g_ThreadClosing and this branch starts a replacement.
        If Isopen Then
            SyncLock g_API_Queue_List.SyncRoot
                ' A live worker that has not flagged closing will loop back to the queue and take
                ' the new node, so nothing needs to change.
                If g_Thread.IsAlive = True AndAlso Not g_ThreadClosing Then
                    Exit Sub
                Else
                    Try
                        ' Reached when the thread was never started, has finished, or is alive but
                        ' past its exit decision. The flag is cleared before the new thread
                        ' starts, so the next check sees a working worker. Any exception from
                        ' these steps is swallowed without a message.
                        g_Thread.Abort()
                        g_ThreadClosing = False
                        g_Thread = New Thread(AddressOf APIRuning)
                        g_Thread.Start()
                    Catch ex As Exception

                    End Try

                End If
            End SyncLock
        Else
            ' Closing aborts the current worker. Nodes still in the queue stay there until a later
            ' queued request starts a new worker through the opening branch.
            If IsNothing(g_Thread) = True Then Exit Sub
            g_Thread.Abort()
        End If
    End Sub

    ''' <summary>
    ''' Worker loop: it takes one node at a time, runs the blocking call for its type and publishes
    ''' the node. It runs until it sees an empty queue, so a burst of requests is served by one
    ''' thread and the thread ends between bursts.
    ''' </summary>
    Public Sub APIRuning()
        System.Console.WriteLine($"{DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")}:线程开始{vbCrLf}")

        While True
            SyncLock g_API_Queue_List.SyncRoot
                ' The emptiness test and the flag write happen together under the lock. That way
                ' IsOprnThread never sees a thread that has decided to quit unless the flag says
                ' so.
                g_ThreadClosing = g_API_Queue_List.Count = 0
                If g_ThreadClosing Then Exit While
            End SyncLock
            ' This loop is the only place in the class that removes nodes. The order is FIFO, so
            ' requests queued as IDs 5, 6 and 7 are served and published in that order.
            Dim node As QueueNode = g_API_Queue_List.Dequeue
            System.Console.WriteLine($"{DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")}:对列处理中 id:{node.g_QueueID}{vbCrLf}")
            ' Each case passes the node's stored key, project ID, database name and password to
            ' its blocking call, and the result is Nothing whenever that call fails. A message box
            ' raised by the call blocks this worker, and so every node behind it, until it is
            ' dismissed.
            Select Case node.g_QueueType
                Case API_Type.Allocation
                    node.g_ResultObject = API_AllocationBarCode(node.g_Queuekey, node.g_QueueProjectID, node.G_dbname, node.g_pwd)
                Case API_Type.CombindSnInfo
                    node.g_ResultObject = API_Combind_Sn_Info(node.g_Queuekey, node.g_QueueProjectID, node.g_QueueDic, node.G_dbname, node.g_pwd)
                Case API_Type.GetSnInfo
                    node.g_ResultObject = API_Get_Sn_Info(node.g_Queuekey, node.g_QueueProjectID, node.G_dbname, node.g_pwd)
            End Select
            System.Console.WriteLine($"{DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")}:对列已回复 id:{node.g_QueueID}{vbCrLf}")
            ' The node is published only after g_ResultObject is assigned, so any node found in
            ' the list already carries its final result.
            g_API_Queue_ResultList.Add(node)
            ' Short pause between nodes; for example, ten queued nodes add about 100 ms of sleep
            ' on top of their HTTP time.
            Threading.Thread.Sleep(10)
        End While
        System.Console.WriteLine($"{DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")}:线程关闭{vbCrLf}")
    End Sub

    ''' <summary>
    ''' Hands out request IDs in the range 1 to 2000: after 2000 the next call returns 1. An ID
    ''' therefore recurs once every 2000 queued requests and is distinct only among recent ones.
    ''' </summary>
    Public Function AutoIncrement() As Integer
        g_API_index += 1
        ' For example, when the counter is at 2000, the increment makes it 2001, this test resets
        ' it to 1, and 1 is returned.
        If g_API_index > 2000 Then
            g_API_index = 1
        End If
        Return g_API_index
    End Function

    ''' <summary>
    ''' API 获取站位信息（同步）
    ''' </summary>
    ''' <param name="snCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function API_AllocationBarCode(ByVal snCode As String, ByVal ProjectID As String, Optional ByVal dbName As String = "uts_drameno", Optional ByVal pwd As String = "YOUR_API_PASSWORD") As AllocationAPI
        ' Blocking call: posts the barcode with the password, database name and project ID. It
        ' returns the parsed reply only when its Status reads true in any letter case. It returns
        ' Nothing on a network error, an empty reply, another Status value or a parse error;
        ' network and parse errors show a message box first.
        Dim apijson As String = String.Empty
        Try
            ' Every value passes through FormValue, so characters such as & or = inside a barcode
            ' cannot split it into extra form fields.
            apijson = PostData("http://data-service.example/CommonApi/AllocationBarcode", $"Pwd={FormValue(pwd)}&Barcode={FormValue(snCode)}&DBName={FormValue(dbName)}&ProjectID={FormValue(ProjectID)}")
        Catch ex As Exception
            ' Any exception from PostData ends here, including the WebException that
            ' HttpWebRequest raises for a non-success HTTP status.
            MsgBox("网络API调用错误，请联系管理员。详情 ：http://data-service.example/CommonApi/AllocationBarcode")
            Return Nothing
        End Try
        ' In VB, a string compared with = to Nothing also counts as equal when it is empty, so an
        ' empty reply body returns Nothing here as well as a null one.
        If apijson = Nothing Then
            Return Nothing
        Else
            Dim apiobj As AllocationAPI = Nothing
            Try
                apiobj = JsonConvert.DeserializeObject(Of AllocationAPI)(apijson)
                ' A reply without Status, or a JSON null that deserializes to Nothing, throws on
                ' this access and is reported by the catch below as a conversion error. The
                ' comparison ignores case, so True, TRUE and true all pass.
                If apiobj.Status.ToLower.Equals("true") Then
                    Return apiobj
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                ' Also reached when the reply lacks Status, so this message does not tell a
                ' malformed body apart from a missing field.
                MsgBox("Json数据转换错误，请联系管理员。详情 ：Json data to AllocationAPI  error")
                Return Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' API 获取站位SN信息（异步，加入队列）
    ''' </summary>
    ''' <param name="snCode"></param>
    ''' <param name="ProjectID"></param>
    ''' <param name="dbName"></param>
    ''' <param name="pwd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function API_Queue_AllocationBarCode(ByVal snCode As String, ByVal ProjectID As String, Optional ByVal dbName As String = "uts_drameno", Optional ByVal pwd As String = "YOUR_API_PASSWORD") As Integer
        ' Queued counterpart of API_AllocationBarCode: records the arguments on a node and returns
        ' at once with the node's ID. The AllocationAPI result, or Nothing, later appears on that
        ' node in g_API_Queue_ResultList.
        Dim qnode As New QueueNode

        qnode.g_QueueID = AutoIncrement()
        qnode.g_QueueType = API_Type.Allocation
        qnode.g_QueueProjectID = ProjectID
        qnode.g_Queuekey = snCode
        qnode.G_dbname = dbName
        qnode.g_pwd = pwd
        ' The node must be enqueued before IsOprnThread runs, so the restart check always sees it
        ' in the queue.
        g_API_Queue_List.Enqueue(qnode)
        IsOprnThread(True)
        Return qnode.g_QueueID

    End Function

    ''' <summary>
    ''' API 获取站位信息（同步）
    ''' </summary>
    ''' <param name="ColumnName"></param>
    ''' <param name="dbName"></param>
    ''' <param name="pwd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function API_Combind_Sn_Info(ByVal ColumnName As String, ByVal ProjectID As String, ByVal dic As Dictionary(Of String, String), Optional ByVal dbName As String = "uts_drameno", Optional ByVal pwd As String = "YOUR_API_PASSWORD") As CombindSnInfo
        ' Blocking call that sends a set of fields together with the key ColumnName. On success it
        ' returns the parsed CombindSnInfo; otherwise it returns Nothing, with the same message
        ' boxes as API_AllocationBarCode. The success field read here is State, not Status.
        Dim apijson As String = String.Empty
        Try
            ' Fields are appended in the order Pwd, DBName, Key, optional JsonData, ProjectID. For
            ' example, a dictionary with Barcode = A1 serializes to {"Barcode":"A1"} and is sent
            ' as JsonData=%7B%22Barcode%22%3A%22A1%22%7D.
            Dim postBody As String = $"Pwd={FormValue(pwd)}&DBName={FormValue(dbName)}&Key={FormValue(ColumnName)}"
            ' With no dictionary, the JsonData field is left out entirely rather than sent empty.
            If Not IsNothing(dic) Then
                postBody = postBody & $"&JsonData={FormValue(JsonConvert.SerializeObject(dic))}"

            End If
            postBody = postBody & $"&ProjectID={FormValue(ProjectID)}"
            apijson = PostData("http://data-service.example/CommonApi/Combind_Sn_Info", postBody)
        Catch ex As Exception
            MsgBox("网络API调用错误，请联系管理员。详情 ：http://data-service.example/CommonApi/AllocationBarcode")
            Return Nothing
        End Try
        If apijson = Nothing Then
            Return Nothing
        Else
            Dim apiobj As CombindSnInfo = Nothing
            Try
                apiobj = JsonConvert.DeserializeObject(Of CombindSnInfo)(apijson)
                ' Success means State equals true, ignoring case; any other value yields Nothing
                ' with no message.
                If apiobj.State.ToLower.Equals("true") Then
                    Return apiobj
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                ' Covers both a malformed reply and a reply that lacks State, since either one
                ' throws inside this Try.
                MsgBox("Json数据转换错误，请联系管理员。详情 ：Json data to AllocationAPI  error")
                Return Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' API 获取站位信息（异步，加入队列）
    ''' </summary>
    ''' <param name="ColumnName"></param>
    ''' <param name="dbName"></param>
    ''' <param name="pwd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function API_Queue_Combind_Sn_Info(ByVal ColumnName As String, ByVal ProjectID As String, ByVal dic As Dictionary(Of String, String), Optional ByVal dbName As String = "uts_drameno", Optional ByVal pwd As String = "YOUR_API_PASSWORD") As Integer
        ' Queued counterpart of API_Combind_Sn_Info; the returned ID identifies the node whose
        ' g_ResultObject will hold the CombindSnInfo or Nothing.
        Dim qnode As New QueueNode

        qnode.g_QueueID = AutoIncrement()
        qnode.g_QueueType = API_Type.CombindSnInfo
        qnode.g_QueueProjectID = ProjectID
        qnode.g_Queuekey = ColumnName
        ' Stores a reference to the caller's dictionary, not a copy. The worker serializes it only
        ' when it reaches this node, so the dictionary's contents at that moment are what gets
        ' sent.
        qnode.g_QueueDic = dic
        qnode.G_dbname = dbName
        qnode.g_pwd = pwd
        g_API_Queue_List.Enqueue(qnode)
        IsOprnThread(True)
        Return qnode.g_QueueID


    End Function

    ''' <summary>
    '''  API 3获取产品测试记录
    ''' </summary>
    ''' <param name="ColumnVal"></param>
    ''' <param name="dbName"></param>
    ''' <param name="pwd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function API_Get_Sn_Info(ByVal ColumnVal As String, ByVal ProjectID As String, Optional ByVal dbName As String = "uts_drameno", Optional ByVal pwd As String = "YOUR_API_PASSWORD") As CombindSnInfo
        ' Blocking read of the record for key ColumnVal. It returns a CombindSnInfo whose data
        ' dictionary the station checks below read, or Nothing on a network error, an empty reply,
        ' a State other than true or a parse error.
        Dim apijson As String = String.Empty
        Try
            Dim postBody As String = $"Pwd={FormValue(pwd)}&DBName={FormValue(dbName)}&Key={FormValue(ColumnVal)}&ProjectID={FormValue(ProjectID)}"
            apijson = PostData("http://data-service.example/CommonApi/Get_Sn_Info", postBody)
            ' An empty or null reply returns Nothing here without any message, the same outcome as
            ' in the other two calls.
            If apijson = Nothing Then Return Nothing
        Catch ex As Exception
            MsgBox("网络API调用错误，请联系管理员。详情 ：http://data-service.example/CommonApi/AllocationBarcode")
            Return Nothing
        End Try

        Dim apiobj As CombindSnInfo = Nothing
        Try
            apiobj = JsonConvert.DeserializeObject(Of CombindSnInfo)(apijson)
            ' Same success rule as API_Combind_Sn_Info: State must read true in any letter case.
            If apiobj.State.ToLower.Equals("true") Then
                Return apiobj
            Else
                Return Nothing
            End If
        Catch ex As Exception
            MsgBox("Json数据转换错误，请联系管理员。详情 ：Json data to AllocationAPI  error")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    '''  API 3获取产品测试记录(异步，加入队列)
    ''' </summary>
    ''' <param name="ColumnVal"></param>
    ''' <param name="dbName"></param>
    ''' <param name="pwd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function API_Queue_Get_Sn_Info(ByVal ColumnVal As String, ByVal ProjectID As String, Optional ByVal dbName As String = "uts_drameno", Optional ByVal pwd As String = "YOUR_API_PASSWORD") As Integer
        ' Queued counterpart of API_Get_Sn_Info. The station checks in this class call the
        ' blocking version instead, because they need the record before they can return.
        Dim qnode As New QueueNode

        qnode.g_QueueID = AutoIncrement()
        qnode.g_QueueType = API_Type.GetSnInfo
        qnode.g_QueueProjectID = ProjectID
        qnode.g_Queuekey = ColumnVal
        qnode.G_dbname = dbName
        qnode.g_pwd = pwd
        g_API_Queue_List.Enqueue(qnode)
        IsOprnThread(True)
        Return qnode.g_QueueID
    End Function

    ''' <summary>
    ''' Prepares one value for the form body. Nothing becomes an empty string, and anything else is
    ''' percent-encoded: A&amp;B=1 becomes A%26B%3D1 and a space becomes %20.
    ''' </summary>
    Private Shared Function FormValue(ByVal value As String) As String
        If value Is Nothing Then Return String.Empty
        Return Uri.EscapeDataString(value)
    End Function

    ''' <summary>
    ''' POST上传数据
    ''' </summary>
    ''' <param name="url"></param>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function PostData(ByVal url As String, ByVal data As String) As String
        ' Process-wide ServicePointManager setting: from here on, requests send their body
        ' immediately instead of first waiting for a 100-Continue reply.
        System.Net.ServicePointManager.Expect100Continue = False

        ' The created request is narrowed to HttpWebRequest implicitly, which relies on url being
        ' an http or https address.
        Dim request As Net.HttpWebRequest = Net.WebRequest.Create(url)
        request.Method = "POST"
        request.ContentType = "application/x-www-form-urlencoded"

        Dim encoding As New Text.UTF8Encoding
        ' FormValue leaves only ASCII characters, so for bodies built in this class the byte count
        ' equals the character count; a 40-character body is 40 bytes.
        Dim postBytes As Byte() = encoding.GetBytes(data)

        ' ContentLength must be set before the request stream is opened and must equal the bytes
        ' written, or the request fails.
        request.ContentLength = postBytes.Length


        Dim requestStream As IO.Stream = request.GetRequestStream
        requestStream.Write(postBytes, 0, postBytes.Length)
        ' The request stream is closed before GetResponse, which completes the body before the
        ' reply is awaited.
        requestStream.Close()


        ' Reads the whole reply as text with StreamReader's default UTF-8 decoding. The Using
        ' block disposes both the response and the reader on return or on an exception.
        Using response As Net.WebResponse = request.GetResponse(), responseReader As New IO.StreamReader(response.GetResponseStream)
            Return responseReader.ReadToEnd
        End Using
    End Function


#Region "切换线"
    ''' <summary>
    ''' Checks, for a named station, that every earlier station in the fixed order T1 to T6 then P1
    ''' to P6 has a result. Station k in that order is read from RESULTk, so T1 to T6 use RESULT1 to
    ''' RESULT6 and P1 to P5 use RESULT7 to RESULT11. It returns True when all earlier fields are
    ''' non-empty and not 0. Otherwise it shows one box naming each failing station and returns
    ''' False.
    ''' </summary>
    Public Function IsALLStation(ByVal station As String, ByVal macstr As String) As Boolean
        ' Blocking read of the product record, sending the index of the current station's parent
        ' project as ProjectID.
        Dim rtnstr = API_Get_Sn_Info(macstr, _utsApp.ProcessStation.ParentProject.Index.ToString)
        Dim strlist As String = ""
        Dim oneStation As String = ""
        ' When the read fails, the answer is False with no message of its own, though the read may
        ' already have shown a network or parse error box.
        If IsNothing(rtnstr) Then
            Return False
        End If
        ' T1 has no earlier station and passes without looking at the record's fields.
        If station.Equals("T1") Then
            Return True
        ElseIf station.Equals("T2") Then
            ' Not binds tighter than OrElse, so this fails when data is Nothing or RESULT1 is
            ' missing or empty, and otherwise when RESULT1 equals 0. The OrElse operand is
            ' evaluated only when the key exists and has a value, so a missing key raises no
            ' exception. For example, RESULT1 = 1 passes, while 0, an empty string or a missing
            ' key fails.
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1"))) OrElse rtnstr.data("RESULT1").Equals("0") Then

                ' Fetches T1's description from the project so the message names the station in
                ' readable form.
                oneStation = CboProject_SelectedIndexChanged("T1")
                strlist = $"T1:{oneStation} 未测试."
                MsgBox(strlist)
                Return False
            Else
                Return True

            End If
        ElseIf station.Equals("T3") Then
            ' Same rule extended to RESULT1 and RESULT2. The chain fails as soon as one field is
            ' missing, empty or 0, and the final OrElse tests RESULT2 for 0 only once everything
            ' before it held.
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) AndAlso Not rtnstr.data("RESULT1").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2"))) OrElse rtnstr.data("RESULT2").Equals("0") Then
                ' After a failure, each earlier field is tested again on its own, so the message
                ' names every untested station, not just the first. A present value of 0 and a
                ' missing or empty value both add a line. When data is Nothing, every test takes
                ' its Else branch and all earlier stations are listed.
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) Then
                    If rtnstr.data("RESULT1").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T1")
                        strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T1")
                    strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) Then
                    If rtnstr.data("RESULT2").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T2")
                        strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T2")
                    strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                End If
                ' For example, RESULT1 = 1 with RESULT2 missing shows a single line for T2 and
                ' returns False.
                MsgBox(strlist)
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("T4") Then
            ' T4 adds RESULT3 to the chain. Each later branch follows the same pattern with one
            ' more field, up to RESULT11 for P6.
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) AndAlso Not rtnstr.data("RESULT1").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) AndAlso Not rtnstr.data("RESULT2").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3"))) OrElse rtnstr.data("RESULT3").Equals("0") Then
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) Then
                    If rtnstr.data("RESULT1").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T1")
                        strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T1")
                    strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) Then
                    If rtnstr.data("RESULT2").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T2")
                        strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T2")
                    strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                End If

                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) Then
                    If rtnstr.data("RESULT3").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T3")
                        strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T3")
                    strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                End If
                MsgBox(strlist)
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("T5") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) AndAlso Not rtnstr.data("RESULT1").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) AndAlso Not rtnstr.data("RESULT2").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) AndAlso Not rtnstr.data("RESULT3").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4"))) OrElse rtnstr.data("RESULT4").Equals("0") Then
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) Then
                    If rtnstr.data("RESULT1").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T1")
                        strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T1")
                    strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) Then
                    If rtnstr.data("RESULT2").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T2")
                        strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T2")
                    strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                End If

                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) Then
                    If rtnstr.data("RESULT3").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T3")
                        strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T3")
                    strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) Then
                    If rtnstr.data("RESULT4").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T4")
                        strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T4")
                    strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                End If
                MsgBox(strlist)
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("T6") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) AndAlso Not rtnstr.data("RESULT1").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) AndAlso Not rtnstr.data("RESULT2").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) AndAlso Not rtnstr.data("RESULT3").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) AndAlso Not rtnstr.data("RESULT4").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5"))) OrElse rtnstr.data("RESULT5").Equals("0") Then
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) Then
                    If rtnstr.data("RESULT1").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T1")
                        strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T1")
                    strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) Then
                    If rtnstr.data("RESULT2").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T2")
                        strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T2")
                    strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                End If

                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) Then
                    If rtnstr.data("RESULT3").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T3")
                        strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T3")
                    strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) Then
                    If rtnstr.data("RESULT4").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T4")
                        strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T4")
                    strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) Then
                    If rtnstr.data("RESULT5").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T5")
                        strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T5")
                    strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                End If
                MsgBox(strlist)
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P1") Then
            ' P1 follows the six T stations, so it needs RESULT1 to RESULT6, reported as T1 to T6.
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) AndAlso Not rtnstr.data("RESULT1").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) AndAlso Not rtnstr.data("RESULT2").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) AndAlso Not rtnstr.data("RESULT3").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) AndAlso Not rtnstr.data("RESULT4").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) AndAlso Not rtnstr.data("RESULT5").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6"))) OrElse rtnstr.data("RESULT6").Equals("0") Then
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) Then
                    If rtnstr.data("RESULT1").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T1")
                        strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T1")
                    strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) Then
                    If rtnstr.data("RESULT2").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T2")
                        strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T2")
                    strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                End If

                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) Then
                    If rtnstr.data("RESULT3").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T3")
                        strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T3")
                    strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) Then
                    If rtnstr.data("RESULT4").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T4")
                        strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T4")
                    strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) Then
                    If rtnstr.data("RESULT5").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T5")
                        strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T5")
                    strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6")) Then
                    If rtnstr.data("RESULT6").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T6")
                        strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T6")
                    strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                End If
                MsgBox(strlist)
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P2") Then
            ' From P2 on, fields beyond RESULT6 are reported under P names; here RESULT7 stands
            ' for P1, the station just before P2.
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) AndAlso Not rtnstr.data("RESULT1").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) AndAlso Not rtnstr.data("RESULT2").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) AndAlso Not rtnstr.data("RESULT3").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) AndAlso Not rtnstr.data("RESULT4").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) AndAlso Not rtnstr.data("RESULT5").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6")) AndAlso Not rtnstr.data("RESULT6").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT7") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT7"))) OrElse rtnstr.data("RESULT7").Equals("0") Then
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) Then
                    If rtnstr.data("RESULT1").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T1")
                        strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T1")
                    strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) Then
                    If rtnstr.data("RESULT2").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T2")
                        strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T2")
                    strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                End If

                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) Then
                    If rtnstr.data("RESULT3").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T3")
                        strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T3")
                    strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) Then
                    If rtnstr.data("RESULT4").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T4")
                        strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T4")
                    strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) Then
                    If rtnstr.data("RESULT5").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T5")
                        strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T5")
                    strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6")) Then
                    If rtnstr.data("RESULT6").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T6")
                        strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T6")
                    strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT7") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT7")) Then
                    If rtnstr.data("RESULT7").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P1")
                        strlist &= $"P1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P1")
                    strlist &= $"P1:{oneStation} 未测试." & vbCrLf
                End If
                MsgBox(strlist)
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P3") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) AndAlso Not rtnstr.data("RESULT1").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) AndAlso Not rtnstr.data("RESULT2").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) AndAlso Not rtnstr.data("RESULT3").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) AndAlso Not rtnstr.data("RESULT4").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) AndAlso Not rtnstr.data("RESULT5").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6")) AndAlso Not rtnstr.data("RESULT6").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT7") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT7")) AndAlso Not rtnstr.data("RESULT7").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT8") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT8"))) OrElse rtnstr.data("RESULT8").Equals("0") Then
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) Then
                    If rtnstr.data("RESULT1").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T1")
                        strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T1")
                    strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) Then
                    If rtnstr.data("RESULT2").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T2")
                        strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T2")
                    strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                End If

                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) Then
                    If rtnstr.data("RESULT3").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T3")
                        strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T3")
                    strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) Then
                    If rtnstr.data("RESULT4").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T4")
                        strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T4")
                    strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) Then
                    If rtnstr.data("RESULT5").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T5")
                        strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T5")
                    strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6")) Then
                    If rtnstr.data("RESULT6").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T6")
                        strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T6")
                    strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT7") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT7")) Then
                    If rtnstr.data("RESULT7").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P1")
                        strlist &= $"P1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P1")
                    strlist &= $"P1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT8") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT8")) Then
                    If rtnstr.data("RESULT8").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P2")
                        strlist &= $"P2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P2")
                    strlist &= $"P2:{oneStation} 未测试." & vbCrLf
                End If
                MsgBox(strlist)
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P4") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) AndAlso Not rtnstr.data("RESULT1").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) AndAlso Not rtnstr.data("RESULT2").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) AndAlso Not rtnstr.data("RESULT3").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) AndAlso Not rtnstr.data("RESULT4").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) AndAlso Not rtnstr.data("RESULT5").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6")) AndAlso Not rtnstr.data("RESULT6").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT7") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT7")) AndAlso Not rtnstr.data("RESULT7").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT8") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT8")) AndAlso Not rtnstr.data("RESULT8").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT9") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT9"))) OrElse rtnstr.data("RESULT9").Equals("0") Then
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) Then
                    If rtnstr.data("RESULT1").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T1")
                        strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T1")
                    strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) Then
                    If rtnstr.data("RESULT2").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T2")
                        strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T2")
                    strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                End If

                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) Then
                    If rtnstr.data("RESULT3").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T3")
                        strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T3")
                    strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) Then
                    If rtnstr.data("RESULT4").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T4")
                        strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T4")
                    strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) Then
                    If rtnstr.data("RESULT5").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T5")
                        strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T5")
                    strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6")) Then
                    If rtnstr.data("RESULT6").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T6")
                        strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T6")
                    strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT7") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT7")) Then
                    If rtnstr.data("RESULT7").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P1")
                        strlist &= $"P1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P1")
                    strlist &= $"P1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT8") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT8")) Then
                    If rtnstr.data("RESULT8").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P2")
                        strlist &= $"P2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P2")
                    strlist &= $"P2:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT9") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT9")) Then
                    If rtnstr.data("RESULT9").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P3")
                        strlist &= $"P3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P3")
                    strlist &= $"P3:{oneStation} 未测试." & vbCrLf
                End If
                MsgBox(strlist)
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P5") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) AndAlso Not rtnstr.data("RESULT1").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) AndAlso Not rtnstr.data("RESULT2").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) AndAlso Not rtnstr.data("RESULT3").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) AndAlso Not rtnstr.data("RESULT4").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) AndAlso Not rtnstr.data("RESULT5").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6")) AndAlso Not rtnstr.data("RESULT6").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT7") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT7")) AndAlso Not rtnstr.data("RESULT7").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT8") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT8")) AndAlso Not rtnstr.data("RESULT8").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT9") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT9")) AndAlso Not rtnstr.data("RESULT9").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT10") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT10"))) OrElse rtnstr.data("RESULT10").Equals("0") Then
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) Then
                    If rtnstr.data("RESULT1").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T1")
                        strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T1")
                    strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) Then
                    If rtnstr.data("RESULT2").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T2")
                        strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T2")
                    strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                End If

                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) Then
                    If rtnstr.data("RESULT3").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T3")
                        strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T3")
                    strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) Then
                    If rtnstr.data("RESULT4").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T4")
                        strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T4")
                    strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) Then
                    If rtnstr.data("RESULT5").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T5")
                        strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T5")
                    strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6")) Then
                    If rtnstr.data("RESULT6").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T6")
                        strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T6")
                    strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT7") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT7")) Then
                    If rtnstr.data("RESULT7").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P1")
                        strlist &= $"P1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P1")
                    strlist &= $"P1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT8") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT8")) Then
                    If rtnstr.data("RESULT8").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P2")
                        strlist &= $"P2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P2")
                    strlist &= $"P2:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT9") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT9")) Then
                    If rtnstr.data("RESULT9").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P3")
                        strlist &= $"P3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P3")
                    strlist &= $"P3:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT10") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT10")) Then
                    If rtnstr.data("RESULT10").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P4")
                        strlist &= $"P4:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P4")
                    strlist &= $"P4:{oneStation} 未测试." & vbCrLf
                End If
                MsgBox(strlist)
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P6") Then
            ' P6 is the last named station and checks all eleven fields, with RESULT11 reported as
            ' P5.
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) AndAlso Not rtnstr.data("RESULT1").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) AndAlso Not rtnstr.data("RESULT2").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) AndAlso Not rtnstr.data("RESULT3").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) AndAlso Not rtnstr.data("RESULT4").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) AndAlso Not rtnstr.data("RESULT5").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6")) AndAlso Not rtnstr.data("RESULT6").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT7") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT7")) AndAlso Not rtnstr.data("RESULT7").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT8") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT8")) AndAlso Not rtnstr.data("RESULT8").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT9") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT9")) AndAlso Not rtnstr.data("RESULT9").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT10") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT10")) AndAlso Not rtnstr.data("RESULT10").Equals("0") AndAlso Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT11") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT11"))) OrElse rtnstr.data("RESULT11").Equals("0") Then
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT1") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT1")) Then
                    If rtnstr.data("RESULT1").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T1")
                        strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T1")
                    strlist &= $"T1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2")) Then
                    If rtnstr.data("RESULT2").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T2")
                        strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T2")
                    strlist &= $"T2:{oneStation} 未测试." & vbCrLf
                End If

                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3")) Then
                    If rtnstr.data("RESULT3").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T3")
                        strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T3")
                    strlist &= $"T3:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4")) Then
                    If rtnstr.data("RESULT4").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T4")
                        strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T4")
                    strlist &= $"T4:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5")) Then
                    If rtnstr.data("RESULT5").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T5")
                        strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T5")
                    strlist &= $"T5:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6")) Then
                    If rtnstr.data("RESULT6").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("T6")
                        strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("T6")
                    strlist &= $"T6:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT7") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT7")) Then
                    If rtnstr.data("RESULT7").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P1")
                        strlist &= $"P1:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P1")
                    strlist &= $"P1:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT8") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT8")) Then
                    If rtnstr.data("RESULT8").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P2")
                        strlist &= $"P2:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P2")
                    strlist &= $"P2:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT9") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT9")) Then
                    If rtnstr.data("RESULT9").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P3")
                        strlist &= $"P3:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P3")
                    strlist &= $"P3:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT10") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT10")) Then
                    If rtnstr.data("RESULT10").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P4")
                        strlist &= $"P4:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P4")
                    strlist &= $"P4:{oneStation} 未测试." & vbCrLf
                End If
                If Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT11") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT11")) Then
                    If rtnstr.data("RESULT11").Equals("0") Then
                        oneStation = CboProject_SelectedIndexChanged("P5")
                        strlist &= $"P5:{oneStation} 未测试." & vbCrLf
                    End If
                Else
                    oneStation = CboProject_SelectedIndexChanged("P5")
                    strlist &= $"P5:{oneStation} 未测试." & vbCrLf
                End If
                MsgBox(strlist)
                Return False
            Else
                Return True
            End If
        End If
        ' A station name outside T1 to T6 and P1 to P6 fails without any message. The comparison
        ' is exact and case-sensitive, so t3, or T3 with a trailing space, ends up here.
        Return False
    End Function

    ''' <summary>
    ''' 自动第几个站位全不过，产品开始检测，批量任务用
    ''' </summary>
    ''' <param name="stationId">站位顺序,第几个站位</param>
    ''' <param name="macstr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsALLStation(ByVal stationId As Integer, ByVal macstr As String) As Boolean
        ' Numeric version of the check: stationId is the position in the station order, and
        ' RESULT1 through RESULT(stationId - 1) must each be non-empty and not 0. Failing stations
        ' are named by their SnListOrder through StationNotTestedText, so this works with whatever
        ' station names the project defines.
        Dim rtnflag As Boolean = True
        Dim resultstr As String = ""
        Dim rtnstr = API_Get_Sn_Info(macstr, _utsApp.ProcessStation.ParentProject.Index.ToString)
        ' Unlike the string overload, a missing record or a missing data dictionary also shows a
        ' message here. A stationId of 0 or less fails the same way.
        If IsNothing(rtnstr) OrElse IsNothing(rtnstr.data) OrElse stationId < 1 Then
            MsgBox("未获取到该产品测试信息，请联系开发者")
            Return False
        Else
            ' For stationId 1 the loop runs zero times and the result is True. For stationId 4
            ' with RESULT1 = 1, RESULT2 = 0 and no RESULT3, fields 2 and 3 fail. Their two lines
            ' are joined and the result is False.
            For i = 1 To stationId - 1
                ' Same short-circuit rule as the string overload: a missing key or an empty value
                ' fails before the comparison with 0 is reached.
                If Not (rtnstr.data.ContainsKey($"RESULT{i}") AndAlso Not String.IsNullOrEmpty(rtnstr.data($"RESULT{i}"))) OrElse rtnstr.data($"RESULT{i}").Equals("0") Then
                    resultstr = resultstr & StationNotTestedText(i)
                    rtnflag = False
                End If
            Next

            ' All failures are shown together in one box after the loop, rather than one box per
            ' station.
            If Not String.IsNullOrEmpty(resultstr) Then
                MsgBox(resultstr)
            End If
            Return rtnflag
        End If

    End Function
#End Region

#Region "检测前一站位是否通过,切换到下一站位"
    ''' <summary>
    ''' 检测前一站位是否通过 切换到下一站
    ''' </summary>
    ''' <param name="station">站位信息</param>
    ''' <param name="macstr">SN号</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsFrontStation(ByVal station As String, ByVal macstr As String) As Boolean
        ' Checks only the station immediately before the named one, using the same name-to-field
        ' order as IsALLStation: T3 needs RESULT2, P1 needs RESULT6 and P6 needs RESULT11. A
        ' failing predecessor gives one message and False.
        Dim rtnstr = API_Get_Sn_Info(macstr, _utsApp.ProcessStation.ParentProject.Index.ToString)
        Dim oneStation As String = ""
        If IsNothing(rtnstr) Then
            Return False
        End If
        ' T1 and T2 pass without any check, so T2 does not require T1 here even though
        ' IsALLStation does. A name matched by no branch reaches the end without a Return, and a
        ' VB Boolean function then returns False.
        If station.Equals("T1") Then
            Return True
        ElseIf station.Equals("T2") Then
            Return True
        ElseIf station.Equals("T3") Then
            ' Fails when data is Nothing, RESULT2 is missing or empty, or RESULT2 is 0; any other
            ' value, for example 1, passes.
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT2") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT2"))) OrElse rtnstr.data("RESULT2").Equals("0") Then

                oneStation = CboProject_SelectedIndexChanged("T2")
                MsgBox($"T2:{oneStation} 未测试.")
                Return False
            Else
                Return True

            End If
        ElseIf station.Equals("T4") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT3") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT3"))) OrElse rtnstr.data("RESULT3").Equals("0") Then
                oneStation = CboProject_SelectedIndexChanged("T3")
                MsgBox($"T3:{oneStation} 未测试.")
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("T5") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT4") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT4"))) OrElse rtnstr.data("RESULT4").Equals("0") Then
                oneStation = CboProject_SelectedIndexChanged("T4")
                MsgBox($"T4:{oneStation} 未测试.")
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("T6") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT5") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT5"))) OrElse rtnstr.data("RESULT5").Equals("0") Then
                oneStation = CboProject_SelectedIndexChanged("T5")
                MsgBox($"T5:{oneStation} 未测试.")
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P1") Then
            ' P1 follows T6 in the order, so the field for its previous station is RESULT6.
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT6") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT6"))) OrElse rtnstr.data("RESULT6").Equals("0") Then
                oneStation = CboProject_SelectedIndexChanged("T6")
                MsgBox($"T6:{oneStation} 未测试.")
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P2") Then
            ' RESULT7 belongs to P1, the first P station, which comes just before P2.
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT7") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT7"))) OrElse rtnstr.data("RESULT7").Equals("0") Then
                oneStation = CboProject_SelectedIndexChanged("P1")
                MsgBox($"P1:{oneStation} 未测试.")
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P3") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT8") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT8"))) OrElse rtnstr.data("RESULT8").Equals("0") Then
                oneStation = CboProject_SelectedIndexChanged("P2")
                MsgBox($"P2:{oneStation} 未测试.")
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P4") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT9") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT9"))) OrElse rtnstr.data("RESULT9").Equals("0") Then
                oneStation = CboProject_SelectedIndexChanged("P3")
                MsgBox($"P3:{oneStation} 未测试.")
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P5") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT10") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT10"))) OrElse rtnstr.data("RESULT10").Equals("0") Then
                oneStation = CboProject_SelectedIndexChanged("P4")
                MsgBox($"P4:{oneStation} 未测试.")
                Return False
            Else
                Return True
            End If
        ElseIf station.Equals("P6") Then
            If Not (Not IsNothing(rtnstr.data) AndAlso rtnstr.data.ContainsKey("RESULT11") AndAlso Not String.IsNullOrEmpty(rtnstr.data("RESULT11"))) OrElse rtnstr.data("RESULT11").Equals("0") Then
                oneStation = CboProject_SelectedIndexChanged("P5")
                MsgBox($"P5:{oneStation} 未测试.")
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' 自动检测前第个站位是否通过,切换到下个站位
    ''' </summary>
    ''' <param name="stationId">站位顺序，第几个站位</param>
    ''' <param name="macstr">sn号码</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsFrontStation(ByVal stationId As Integer, ByVal macstr As String) As Boolean

        ' Numeric version: only the field for position stationId - 1 is checked, so stationId 3
        ' reads RESULT2 and ignores RESULT1.
        Dim rtnstr = API_Get_Sn_Info(macstr, _utsApp.ProcessStation.ParentProject.Index.ToString)

        '检测前面一站位
        If IsNothing(rtnstr) OrElse IsNothing(rtnstr.data) OrElse stationId < 1 Then
            MsgBox("未获取到该产品测试信息，请联系开发者")
            Return False
        Else
            ' Position 1 has no predecessor; it passes once the record and its data dictionary
            ' have been read.
            If stationId = 1 Then
                '第一个站位直接不用检测 直接做
                Return True
            Else
                ' i is the position of the previous station, so RESULT{i} holds that station's
                ' outcome.
                Dim i = stationId - 1 '检查前面一站位
                ' Fails on a missing key, an empty value or a value of 0. The message text comes
                ' from the station whose SnListOrder equals i.
                If Not (rtnstr.data.ContainsKey($"RESULT{i}") AndAlso Not String.IsNullOrEmpty(rtnstr.data($"RESULT{i}"))) OrElse rtnstr.data($"RESULT{i}").Equals("0") Then

                    MsgBox(StationNotTestedText(i))
                    Return False
                End If
                Return True
            End If
        End If

    End Function
#End Region

#Region "根据站位顺序获取站位注释"

    ''' <summary>
    ''' 根据站位顺序获取 注释信息
    ''' </summary>
    ''' <param name="thestation">站位信息</param>
    ''' <remarks></remarks>
    Private Function CboProject_SelectedIndexChanged(ByVal thestation As String) As String

        ' Maps a station name such as T3 to its description for the messages above. It constructs
        ' a fresh project object for the current account and project on every call, so a message
        ' listing five stations constructs it five times.
        Dim objproject As New UTS_Core.UTSModule.Project.ProjectInfo(_utsApp.Account.UserId, _utsApp.Account.UserName, _utsApp.ProcessStation.ParentProject.Name, UTS_Core.UTSModule.Project.ProjectInfo.InitializeModeEnum.Mode_All)
        If IsNothing(objproject) Then
            Return "站位信息异常请联系开发者！"
        End If

        For Each objstation As UTS_Core.UTSModule.Station.ProcessStation In objproject.Station
            ' Both names are trimmed before comparing, but the comparison remains case-sensitive.
            If objstation.Name.Trim().Equals(thestation.Trim) Then
                Return objstation.Description
            End If
        Next

        ' Fallback text returned when no station of the project carries that name.
        Return "未找到该站位描述."

    End Function


    Private Function StationNotTestedText(ByVal thestationid As Integer) As String

        ' Maps a position in the station order to a ready message line: Name:Description, then the
        ' untested text and a line break. For example, position 2 matches the station whose
        ' SnListOrder is 2. Like the name lookup, it constructs a fresh project object on every
        ' call.
        Dim objproject As New UTS_Core.UTSModule.Project.ProjectInfo(_utsApp.Account.UserId, _utsApp.Account.UserName, _utsApp.ProcessStation.ParentProject.Name, UTS_Core.UTSModule.Project.ProjectInfo.InitializeModeEnum.Mode_All)
        If IsNothing(objproject) Then
            Return "站位信息异常请联系开发者！"
        End If

        For Each objstation As UTS_Core.UTSModule.Station.ProcessStation In objproject.Station
            ' Matching is by SnListOrder, so the numeric checks rely on those values lining up
            ' with the RESULTn field numbers.
            If objstation.SnListOrder = thestationid Then
                Return $"{objstation.Name.Trim }:{objstation.Description}未测试.{vbCrLf}"
            End If
        Next

        ' The fallback text has no line break, so when several lookups miss, their texts run
        ' together on one line of the box.
        Return "未找到该站位描述."

    End Function

#End Region



    ''' <summary>
    ''' Records one station's outcome for a product by queuing a combine request. The request sets
    ''' RESULTn to isok and Sn to the current local time, with Barcode holding the product's SN. For
    ''' station 3 with isok 1, the dictionary holds Barcode, RESULT3 = 1 and S3 in yyyy-MM-dd
    ''' HH:mm:ss form. The call returns before the write happens, and the queue ID is not kept.
    ''' </summary>
    Public Sub SetStationflag(ByVal thestationid As Integer, ByVal macstr As String, ByVal isok As String)
        Dim Dicdata As New Dictionary(Of String, String)
        Dicdata.Add("Barcode", macstr)
        ' The field name uses the same numbering the station checks read. Writing station 3 is
        ' therefore what lets a later check of station 4 pass, provided isok is non-empty and not
        ' 0.
        Dicdata.Add($"RESULT{thestationid}", isok)
        Dicdata.Add($"S{thestationid}", String.Format("{0:yyyy-MM-dd HH:mm:ss}", Now))
        ' Sends Barcode as the Key, matching the dictionary entry that carries the SN. The
        ' database name and password fall back to the defaults of API_Queue_Combind_Sn_Info.
        API_Queue_Combind_Sn_Info("Barcode", _utsApp.ProcessStation.ParentProject.Index.ToString(), Dicdata)

    End Sub

End Class
