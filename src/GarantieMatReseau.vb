''' <summary>
''' Empty subclass of Modele: all state and behaviour come from it.
''' </summary>
Public Class GarantieMatReseau
    Inherits Modele
End Class
