' Holds string key/value data, created empty with each instance, with message and state.
Imports Newtonsoft.Json

Public Class CombindSnInfo


    Public data As New Dictionary(Of String, String)
    Public Message As String
    Public State As String
End Class
