''' <summary>
''' Holds one state record, with one public property per field of the API's JSON. It has no methods
''' or constructors of its own, so Json.NET can fill it by property name. Flags such as is_recursive
''' and the is_visible_ set are plain Integers, and dates are plain Strings, so callers convert them
''' themselves. Unlike GLPI_Calendar and GLPI_RuleAction, it makes no HTTP call.
''' </summary>
Public Class GLPI_State
    Public Property id As Integer
    Public Property name As String
    Public Property entities_id As Integer
    Public Property is_recursive As Integer
    Public Property comment As String
    Public Property states_id As Integer
    Public Property completename As String
    Public Property level As Integer
    Public Property ancestors_cache As String
    Public Property sons_cache As String
    Public Property is_visible_computer As Integer
    Public Property is_visible_monitor As Integer
    Public Property is_visible_networkequipment As Integer
    Public Property is_visible_peripheral As Integer
    Public Property is_visible_phone As Integer
    Public Property is_visible_printer As Integer
    Public Property is_visible_softwareversion As Integer
    Public Property is_visible_softwarelicense As Integer
    Public Property is_visible_line As Integer
    Public Property is_visible_certificate As Integer
    Public Property is_visible_rack As Integer
    Public Property is_visible_passivedcequipment As Integer
    Public Property is_visible_enclosure As Integer
    Public Property is_visible_pdu As Integer
    Public Property is_visible_cluster As Integer
    Public Property is_visible_contract As Integer
    Public Property is_visible_appliance As Integer
    Public Property date_mod As String
    Public Property date_creation As String
    Public Property links As Link()

End Class
