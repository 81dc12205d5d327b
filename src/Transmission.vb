''' <summary>
''' Adds nothing to Modele and overrides nothing, so instances behave like it.
''' </summary>
Public Class Transmission
    Inherits Modele
End Class
