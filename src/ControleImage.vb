''' <summary>
''' Inherits everything from Modele and declares nothing of its own.
''' </summary>
Public Class ControleImage
    Inherits Modele
End Class
