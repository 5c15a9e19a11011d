''' <summary>
''' Plain holder for one queued item; g_QueueDic starts as Nothing until assigned, and
''' g_ResultObject is an untyped Object that readers must cast.
''' </summary>
Public Class QueueNode


    Public g_QueueID As Integer      '顺序
    Public g_QueueType As Integer    '分类，ProcessControlAPI.API_Type
    Public g_QueueDic As Dictionary(Of String, String)   '参数
    Public g_QueueProjectID As String   '项目
    Public g_Queuekey As String       '产品条码，或合并时的关键列名
    Public g_pwd As String
    Public G_dbname As String
    Public g_ResultObject As Object   '返回参数

End Class
