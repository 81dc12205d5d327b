''' <summary>
''' Declares no members; everything it has comes from Modele.
''' </summary>
Public Class GarantieOrdinateur
    Inherits Modele
End Class
