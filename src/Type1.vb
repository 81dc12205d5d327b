''' <summary>
''' Intervention's shape but with choice_type instead of multiple, path and columns.
''' </summary>
Public Class Type1
    Public Property value As String
    Public Property type As String
    Public Property valuesAsArray As String()
    Public Property choice_type As String
    Public Property hidden As String
    Public Property time As Object
End Class
