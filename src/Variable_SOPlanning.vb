''' <summary>
''' Endpoint URL plus a name and value pair used to authenticate requests.
''' </summary>
Module Variable_SOPlanning

#Region "VARIABLE API SOPLANNING"

    Public SOPlanning_API_URL As String = "https://planning.societe.example/www/api/endpoint.php"

    Public SOPlanning_API_Key As String = "SOPLANNING-API"
    Public SOPlanning_API_Value As String = "<SOPLANNING_API_KEY>"

#End Region

End Module
