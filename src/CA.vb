''' <summary>
''' Defines CA_Porte_Config, whose integer values are Sans, Partielle and Totale.
''' </summary>
Public Module CA

#Region "Enumerations"

    Public Enum CA_Porte_Config As Integer
        Sans = 0
        Partielle = 1
        Totale = 2
    End Enum

#End Region

End Module
