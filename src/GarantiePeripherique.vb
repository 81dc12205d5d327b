''' <summary>
''' Only a distinct type name over Modele; the body is empty.
''' </summary>
Public Class GarantiePeripherique
    Inherits Modele
End Class
