''' <summary>
''' Holds one profile record as a flat set of auto-implemented properties with no logic of its own,
''' so every value is stored and returned unchanged by whatever code sets or reads it.
''' </summary>
Public Class GLPI_ActiveProfile
    ''' <summary>
    ''' Integer properties start at 0 when never set, so an id of 0 cannot be told apart from a
    ''' record whose id was never assigned.
    ''' </summary>
    Public Property id As Integer
    Public Property name As String
    Public Property is_default As Integer
    Public Property helpdesk_hardware As Integer
    ''' <summary>
    ''' The empty parentheses after the name are the property's parameter list, not an array rank,
    ''' so this is a one-dimensional String array; it starts as Nothing rather than as an empty
    ''' array, so callers must check for Nothing before looping over it.
    ''' </summary>
    Public Property helpdesk_item_type() As String()
    ''' <summary>
    ''' Typed as Object, like the other status fields, comment and date_creation, so it can hold any
    ''' runtime value, including Nothing, and code reading it has to test the actual type before
    ''' casting.
    ''' </summary>
    Public Property ticket_status As Object
    ''' <summary>
    ''' Kept as a String, so no date parsing or validation happens here, and unlike date_creation it
    ''' can only ever hold text or Nothing.
    ''' </summary>
    Public Property date_mod As String
    Public Property comment As Object
    Public Property problem_status As Object
    ''' <summary>
    ''' A plain Integer with no range check, so any value, including a negative one, is stored
    ''' exactly as given.
    ''' </summary>
    Public Property create_ticket_on_login As Integer
    Public Property tickettemplates_id As Integer
    Public Property changetemplates_id As Integer
    Public Property problemtemplates_id As Integer
    Public Property change_status As Object
    ''' <summary>
    ''' Each element is an Object, so the array may mix value types; a missing array is Nothing, not
    ''' zero-length, and must be checked before indexing.
    ''' </summary>
    Public Property managed_domainrecordtypes As Object()
    Public Property date_creation As Object
    ''' <summary>
    ''' From here on every property is a flat Integer with the same default of 0, so after an
    ''' instance is filled, a value that was never supplied and one that was explicitly 0 look
    ''' identical.
    ''' </summary>
    Public Property appliance As Integer
    Public Property bookmark_public As Integer
    Public Property budget As Integer
    Public Property calendar As Integer
    Public Property cartridge As Integer
    Public Property certificate As Integer
    Public Property change As Integer
    Public Property changevalidation As Integer
    Public Property cluster As Integer
    Public Property computer As Integer
    Public Property config As Integer
    Public Property consumable As Integer
    Public Property contact_enterprise As Integer
    Public Property contract As Integer
    Public Property dashboard As Integer
    Public Property datacenter As Integer
    Public Property device As Integer
    Public Property devicesimcard_pinpuk As Integer
    Public Property document As Integer
    Public Property domain As Integer
    Public Property dropdown As Integer
    Public Property entity As Integer
    Public Property externalevent As Integer
    Public Property followup As Integer
    Public Property global_validation As Integer
    Public Property group As Integer
    Public Property infocom As Integer
    Public Property internet As Integer
    Public Property itilcategory As Integer
    Public Property itiltemplate As Integer
    Public Property knowbase As Integer
    Public Property knowbasecategory As Integer
    Public Property license As Integer
    Public Property line As Integer
    Public Property lineoperator As Integer
    Public Property link As Integer
    Public Property location As Integer
    Public Property logs As Integer
    Public Property monitor As Integer
    Public Property netpoint As Integer
    Public Property networking As Integer
    Public Property notification As Integer
    Public Property password_update As Integer
    Public Property peripheral As Integer
    Public Property personalization As Integer
    Public Property phone As Integer
    Public Property planning As Integer
    ''' <summary>
    ''' The plugin_ properties are ordinary members like the rest; the class has no general
    ''' collection for extra values, so data for a plugin not listed here cannot be held by an
    ''' instance at all.
    ''' </summary>
    Public Property plugin_accounts As Integer
    Public Property plugin_accounts_hash As Integer
    Public Property plugin_accounts_my_groups As Integer
    Public Property plugin_accounts_open_ticket As Integer
    Public Property plugin_accounts_see_all_users As Integer
    Public Property plugin_activity As Integer
    Public Property plugin_activity_all_users As Integer
    Public Property plugin_activity_can_requestholiday As Integer
    Public Property plugin_activity_can_validate As Integer
    Public Property plugin_activity_statistics As Integer
    Public Property plugin_addressing As Integer
    Public Property plugin_addressing_use_ping_in_equipment As Integer
    Public Property plugin_archires As Integer
    Public Property plugin_barcode_barcode As Integer
    Public Property plugin_barcode_config As Integer
    Public Property plugin_datainjection_model As Integer
    Public Property plugin_datainjection_use As Integer
    Public Property plugin_geninventorynumber As Integer
    Public Property plugin_manageentities As Integer
    Public Property plugin_manageentities_cri_create As Integer
    Public Property plugin_moreticket As Integer
    Public Property plugin_moreticket_hide_task_duration As Integer
    Public Property plugin_moreticket_justification As Integer
    Public Property plugin_pdf As Integer
    Public Property plugin_reports_applicationsbylocation As Integer
    Public Property plugin_reports_doublons As Integer
    Public Property plugin_reports_equipmentbygroups As Integer
    Public Property plugin_reports_equipmentbylocation As Integer
    Public Property plugin_reports_globalhisto As Integer
    Public Property plugin_reports_histohard As Integer
    Public Property plugin_reports_histoinst As Integer
    Public Property plugin_reports_infocom As Integer
    Public Property plugin_reports_iteminstall As Integer
    Public Property plugin_reports_licenses As Integer
    Public Property plugin_reports_licensesexpires As Integer
    Public Property plugin_reports_listequipmentbylocation As Integer
    Public Property plugin_reports_listgroups As Integer
    Public Property plugin_reports_location As Integer
    Public Property plugin_reports_pcsbyentity As Integer
    Public Property plugin_reports_printers As Integer
    Public Property plugin_reports_rules As Integer
    Public Property plugin_reports_searchinfocom As Integer
    Public Property plugin_reports_softnotinstalled As Integer
    Public Property plugin_reports_softversioninstallations As Integer
    Public Property plugin_reports_statnightticketsbypriority As Integer
    Public Property plugin_reports_statticketsbyentity As Integer
    Public Property plugin_reports_statticketsbypriority As Integer
    Public Property plugin_reports_statusertask As Integer
    Public Property plugin_reports_transferreditems As Integer
    Public Property plugin_reports_zombies As Integer
    Public Property plugin_tag_tag As Integer
    Public Property printer As Integer
    Public Property problem As Integer
    Public Property profile As Integer
    Public Property project As Integer
    Public Property projecttask As Integer
    Public Property queuednotification As Integer
    Public Property reminder_public As Integer
    Public Property reports As Integer
    Public Property reservation As Integer
    Public Property rssfeed_public As Integer
    Public Property rule_asset As Integer
    ''' <summary>
    ''' Names such as rule_dictionnary_dropdown are used exactly as written; renaming any property
    ''' changes the member name that reflection or any name-based binding will look for.
    ''' </summary>
    Public Property rule_dictionnary_dropdown As Integer
    Public Property rule_dictionnary_printer As Integer
    Public Property rule_dictionnary_software As Integer
    Public Property rule_import As Integer
    Public Property rule_ldap As Integer
    Public Property rule_mailcollector As Integer
    Public Property rule_softwarecategories As Integer
    Public Property rule_ticket As Integer
    Public Property search_config As Integer
    Public Property show_group_hardware As Integer
    Public Property slm As Integer
    Public Property software As Integer
    Public Property solutiontemplate As Integer
    Public Property state As Integer
    Public Property statistic As Integer
    Public Property task As Integer
    Public Property taskcategory As Integer
    Public Property ticket As Integer
    Public Property ticketcost As Integer
    Public Property ticketrecurrent As Integer
    Public Property ticketvalidation As Integer
    Public Property transfer As Integer
    Public Property typedoc As Integer
    ''' <summary>
    ''' As with every Integer here, setting this to some value and later back to 0 leaves no trace,
    ''' because the class keeps no record of which properties were ever assigned.
    ''' </summary>
    Public Property user As Integer
End Class
