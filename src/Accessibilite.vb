''' <summary>
''' Adds no members to Modele; only its type name differs.
''' </summary>
Public Class Accessibilite
    Inherits Modele
End Class
