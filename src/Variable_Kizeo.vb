''' <summary>
''' Base URL and token for the v3 REST interface, both fixed strings.
''' </summary>
Module Variable_Kizeo

#Region "VARIABLE API KIZEO"

    Public Kizeo_API_URL As String = "https://www.kizeoforms.com/rest/v3"
    Public Kizeo_API_TOKEN As String = "<KIZEO_API_TOKEN>"

#End Region

End Module
