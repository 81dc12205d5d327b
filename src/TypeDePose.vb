''' <summary>
''' Empty class body; all members are inherited from Modele.
''' </summary>
Public Class TypeDePose
    Inherits Modele
End Class
