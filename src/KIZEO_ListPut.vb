''' <summary>
''' Carries a list of strings under a single items property.
''' </summary>
Public Class KIZEO_ListPut
    Public Property items As List(Of String)

End Class
