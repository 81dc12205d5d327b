''' <summary>
''' Holds session values in auto-implemented properties with no logic or checks, so each starts as
''' Nothing or zero until assigned.
''' </summary>
Public Class Session
    Public Property valid_id As String
    Public Property glpi_currenttime As String
    Public Property glpi_use_mode As Integer
    Public Property glpiID As Integer
    Public Property glpiis_ids_visible As String
    Public Property glpifriendlyname As String
    Public Property glpiname As String
    Public Property glpirealname As String
    Public Property glpifirstname As String
    Public Property glpidefault_entity As Integer

    Public Property glpiextauth As Integer
    Public Property glpiauthtype As Integer
    Public Property glpiroot As String
    Public Property glpilanguage As String
    Public Property glpiactiveprofile As GLPI_ActiveProfile


    Public Property glpiactiveentities_string As String
    ''' <summary>
    ''' Elements are untyped Object, and nothing keeps this array matching the string form below.
    ''' </summary>
    Public Property glpiparententities As Object()
    Public Property glpiparententities_string As String

    Public Property glpiactive_entity As Integer
    Public Property glpiactive_entity_recursive As Integer
    Public Property glpiactive_entity_name As String
    Public Property glpiactive_entity_shortname As String
    Public Property glpishowallentities As Integer

    ''' <summary>
    ''' Defaults to Nothing rather than an empty array, so callers must check before iterating.
    ''' </summary>
    Public Property glpigroups As Integer()

End Class
