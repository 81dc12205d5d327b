''' <summary>
''' Modele subclass with no added fields, methods or overrides.
''' </summary>
Public Class GarantiePdu
    Inherits Modele
End Class
