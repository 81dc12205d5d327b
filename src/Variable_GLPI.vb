''' <summary>
''' Shared state for calls to the REST endpoint in GLPI_API_URL: tokens, a session, a range string,
''' a table and cached lists. Only the URL, range and DataTable get initial values. The tokens, the
''' session and every list stay Nothing until some code assigns them, so readers must expect
''' Nothing.
''' </summary>
Module Variable_GLPI

#Region "VARIABLE API GLPI"

    Public GLPI_API_URL As String = "https://maintenance.societe.example/apirest.php"
    Public GLPI_API_APP_TOKEN As String
    Public GLPI_API_USER_TOKEN As String
    ''' <summary>
    ''' Session token and session object are separate fields, so code that updates one must also
    ''' keep the other consistent.
    ''' </summary>
    Public GLPI_API_SESSION_TOKEN As String
    Public GLPI_API_SESSION As GLPI_Session
    Public GLPI_API_ADMUSER_TOKEN As String
    ''' <summary>
    ''' Range is held as a single start-end string rather than two numbers.
    ''' </summary>
    Public GLPI_API_GET_Range As String = "0-5000"

#End Region

#Region "VARIABLE DATATABLE"

    ''' <summary>
    ''' Created empty with New, unlike the lists below, so it can be filled without first being
    ''' assigned.
    ''' </summary>
    Public GLPI_DT_Nature_Equipement As New Data.DataTable

#End Region

#Region "LIST OF GLPI OBJECTS"
    ''' <summary>
    ''' Declared without New, so each list is Nothing until it is assigned.
    ''' </summary>
    Public GLPI_List_Entity As List(Of GLPI_Entity)
    Public GLPI_List_User As List(Of GLPI_User)
    Public GLPI_List_PluginFieldsUseridkizeo As List(Of GLPI_PluginFieldsUseridkizeo)
    Public GLPI_List_Manufacturer As List(Of GLPI_Manufacturer)
    Public GLPI_List_PendingReason As List(Of GLPI_PendingReason)
    Public GLPI_List_ComputerType As List(Of GLPI_ComputerType)
    Public GLPI_List_PeripheralType As List(Of GLPI_PeripheralType)
    Public GLPI_List_NetworkEquipmentType As List(Of GLPI_NetworkEquipmentType)
    Public GLPI_List_PDUType As List(Of GLPI_PDUType)
    Public GLPI_List_PhoneType As List(Of GLPI_PhoneType)
    Public GLPI_List_EnclosureType As List(Of GLPI_EnclosureType)
    Public GLPI_List_RackType As List(Of GLPI_RackType)
    Public GLPI_List_ClusterType As List(Of GLPI_ClusterType)
    Public GLPI_List_ComputerModel As List(Of GLPI_ComputerModel)
    Public GLPI_List_PeripheralModel As List(Of GLPI_PeripheralModel)
    Public GLPI_List_NetworkEquipmentModel As List(Of GLPI_NetworkEquipmentModel)
    Public GLPI_List_PDUModel As List(Of GLPI_PDUModel)
    Public GLPI_List_PhoneModel As List(Of GLPI_PhoneModel)
    Public GLPI_List_EnclosureModel As List(Of GLPI_EnclosureModel)
    Public GLPI_List_ItemModelgarantie As List(Of GLPI_PluginFieldsItemModelgarantie)
    ''' <summary>
    ''' These two lists have the same element type but are filled and used independently.
    ''' </summary>
    Public GLPI_List_Group_User_RespTravaux As List(Of GLPI_Group_User)
    Public GLPI_List_Group_User_SuiviTravaux As List(Of GLPI_Group_User)

    Public GLPI_List_Itemtypesynoptique As List(Of GLPI_PluginFieldsItemtypesynoptique)
    Public GLPI_List_Itemtypeliaison As List(Of GLPI_PluginFieldsTypedeliaisonfielddropdown)
    Public GLPI_List_Solutionlogicielle As List(Of GLPI_PluginFieldsSolutionlogiciellefield)


    Public GLPI_List_Peripheralmodeltoolboxconfigurateurca As List(Of GLPI_PluginFieldsPeripheralmodeltoolboxconfigurateurca)

#End Region

End Module
