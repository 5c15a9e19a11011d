''' <summary>
''' Pairs one Contjsonrusil record with a message string; holds no logic.
''' </summary>
Public Class ContJsonPtr
    Public Data As Contjsonrusil
    Public Message As String
End Class
