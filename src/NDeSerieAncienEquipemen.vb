''' <summary>
''' Inherits NDeSerie1's five properties and declares nothing more itself.
''' </summary>
Public Class NDeSerieAncienEquipemen
    Inherits NDeSerie1
End Class
