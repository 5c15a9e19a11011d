''' <summary>
''' Holds only public fields and no methods: string identifiers, codes, weight and print count, two
''' DateTime stamps, and twelve string slots T1–T6 and P1–P6. Unassigned strings stay Nothing, and
''' unassigned dates stay DateTime.MinValue.
''' </summary>
Public Class Contjsonrusil

    Public ID As String
    Public ProjectID As String
    Public Barcode As String
    Public ImportDateTime As DateTime
    Public UpdateTime As DateTime
    Public Mars_ColorBox_BarCode As String
    Public Mars_OutBoxCode As String
    Public Mars_MacCodeP As String
    Public Mars_UnitWeigth As String
    Public Label_Print_Cnt As String
    Public T1 As String
    Public T2 As String
    Public T3 As String
    Public T4 As String
    Public T5 As String
    Public T6 As String
    Public P1 As String
    Public P2 As String
    Public P3 As String
    Public P4 As String
    Public P5 As String
    Public P6 As String

End Class
