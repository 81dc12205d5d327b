''' <summary>
''' Plain data holder with auto-implemented properties and no logic, so every value is set from
''' outside the class.
''' </summary>
Public Class GLPI_PluginFieldsUseridkizeo
    Public Property id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    Public Property plugin_fields_containers_id As Integer
    Public Property idkizeofield As String
    ''' <summary>
    ''' The links array stays Nothing until something assigns it.
    ''' </summary>
    Public Property links As Link()
End Class

Public Class GLPI_Group_User
    Public Property id As Integer
    Public Property users_id As Integer
    Public Property groups_id As Integer
    ''' <summary>
    ''' The three flag properties are Integer, not Boolean, so any number assigned is stored
    ''' unchanged.
    ''' </summary>
    Public Property is_dynamic As Integer
    Public Property is_manager As Integer
    Public Property is_userdelegate As Integer
    Public Property links As Link()
End Class

Public Class GLPI_Useremail
    Public Property id As Integer
    Public Property users_id As Integer
    ''' <summary>
    ''' is_default and is_dynamic are Integers as well, with no conversion to Boolean here.
    ''' </summary>
    Public Property is_default As Integer
    Public Property is_dynamic As Integer
    Public Property email As String
    Public Property links As Link()
End Class

Public Class GLPI_Garantie
    Public Property id As Integer
    Public Property items_id As Integer
    Public Property itemtype As String
    Public Property plugin_fields_containers_id As Integer
    ''' <summary>
    ''' Integer-typed, so fractional values cannot be held.
    ''' </summary>
    Public Property garantiemoisfield As Integer
    Public Property links As Link()
End Class
