Public Class QueueNode


    Public g_QueueID As Integer      '顺序
    Public g_QueueType As Integer    '分类 1单独处理，2是带传参数
    ''' <summary>
    ''' Has no initial value, so it stays Nothing until a caller assigns a dictionary.
    ''' </summary>
    Public g_QueueDic As Dictionary(Of String, String)   '参数
    Public g_QueueProjectID As String   '项目
    Public g_Queuekey As String       '队列名字，根据队列名字判断处理方式
    Public g_pwd As String
    Public G_dbname As String
    Public g_ResultObject As Object   '返回参数

End Class
