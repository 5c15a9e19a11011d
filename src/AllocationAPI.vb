' Plain holder for a colour box barcode plus message, barcode and status strings.
Imports Newtonsoft.Json

Public Class AllocationAPI
    '请求参数， 
    Public Mars_ColorBox_BarCode As String      '颜色箱号码
    Public Message As String
    Public Barcodeas As String
    Public Status As String


End Class
