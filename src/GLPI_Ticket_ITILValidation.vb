''' <summary>
''' Holds a validation or solution record attached to an item through itemtype and items_id. The
''' fields typed as Object can hold whatever value is assigned, including Nothing, and the class has
''' no methods.
''' </summary>
Public Class GLPI_Ticket_ITILValidation
    Public Property id As Integer
    Public Property itemtype As String
    Public Property items_id As Integer
    Public Property solutiontypes_id As Integer
    Public Property solutiontype_name As Object
    Public Property content As String
    Public Property date_creation As String
    Public Property date_mod As String
    Public Property date_approval As Object
    Public Property users_id As Integer
    Public Property user_name As Object
    Public Property users_id_editor As Integer
    Public Property users_id_approval As Integer
    Public Property user_name_approval As Object
    Public Property status As Integer
    Public Property itilfollowups_id As Object
    Public Property links As Link()
End Class
