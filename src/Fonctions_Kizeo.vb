Imports System.IO
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp

Module Fonctions_Kizeo

    ''' <summary>
    ''' Permet de marquer un enregistrement comme importé donc lu pour ne plus être sélectionné
    ''' </summary>
    ''' <param name="formId">ID du formulaire</param>
    ''' <param name="dataId">ID de l'enregistrement</param>
    ''' <returns>retourne un message JSON de retour avec le status</returns>
    Public Function F_Kizeo_MarkAsRead(formId As String, dataId As Integer) As String

        ' formId is put into the URL without escaping, so it must already be URL-safe.
        Dim Client_API As RestClient = New RestClient(Kizeo_API_URL & "/forms/" & formId & "/markasread")
        Dim Req_API As RestRequest = New RestRequest(Method.POST)
        Req_API.AddHeader("Accept", "*/*")
        Req_API.AddHeader("Content-Type", "application/json")
        Req_API.AddHeader("Authorization", Kizeo_API_TOKEN)
        ' The service takes a list of record IDs, so a single record is sent as a one-element
        ' list, giving a body like data_ids: [42].
        Dim dataIds As List(Of Integer) = New List(Of Integer)
        dataIds.Add(dataId)
        Dim Corps As Kizeo_Post_Markasread = New Kizeo_Post_Markasread() With {
            .data_ids = dataIds
        }

        Req_API.AddJsonBody(JsonConvert.SerializeObject(Corps, Formatting.Indented))

        ' This returns the raw response body whatever the HTTP status, so callers must read it to
        ' detect a failure.
        Return Client_API.Execute(Req_API).Content.ToString

    End Function

    ''' <summary>
    ''' Télécharge le(s) pièce(s) jointe(s) d'un enregistrement. si multiple le téléchargement est fait par boucle
    ''' </summary>
    ''' <param name="formId">id du formulaire</param>
    ''' <param name="dataId">id de l'enregistrement</param>
    ''' <param name="mediaName">Nom de la pièce jointe ou la liste des pièces jointes</param>
    ''' <param name="titre">Préfixe du nom du fichier fichier</param>
    ''' <returns>Chemin d'accès vers la ou les pièces jointes</returns>
    Public Function F_Kizeo_Download_Photos(formId As String, dataId As String, mediaName As String, titre As String) As List(Of String)
        ' i only advances after a successful save, so file numbers have no gaps. With three names
        ' where the second fails, the files are titre_1.jpg and titre_2.jpg.
        Dim i As Integer = 1
        Dim Chemins_Image As New List(Of String)
        ' Names are comma-separated and each is trimmed before use. An empty mediaName still gives
        ' one empty name and one request.
        Dim ListImage() As String = mediaName.Split(","c)

        For Each Image In ListImage
            Dim Client_API As RestClient = New RestClient(Kizeo_API_URL & "/forms/" & formId & "/data/" & dataId & "/medias/" & Trim(Image))
            Dim Req_API As RestRequest = New RestRequest(Method.GET)
            Req_API.AddHeader("Accept", "*/*")
            Req_API.AddHeader("Content-Type", "application/json")
            Req_API.AddHeader("Authorization", Kizeo_API_TOKEN)

            Try
                Dim response As Byte() = Client_API.DownloadData(Req_API)
                ' The file is always saved as .jpg whatever the media type. An existing file with
                ' the same name is overwritten.
                IO.File.WriteAllBytes(Dossier_Temporaire & "\" & titre & "_" & i & ".jpg", response)
                Chemins_Image.Add(Dossier_Temporaire & "\" & titre & "_" & i & ".jpg")
                i = i + 1
            Catch ex As Exception
                ' A failed download is logged and skipped, so the returned list can be shorter
                ' than the name list, or empty.
                Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name & " - formId:" & formId & " dataId:" & dataId & " mediaName:" & mediaName, ex.Message)
            End Try
        Next
        Return Chemins_Image
    End Function

End Module
