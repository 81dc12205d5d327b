''' <summary>
''' Wraps any object in a single input property, adding one level of nesting.
''' </summary>
Public Class GLPI_Input
    Public Property input As Object
End Class
