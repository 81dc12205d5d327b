' Stand-in for the hosts this machine can't reach: GLPI's REST API (/apirest.php), Kizeo Forms
' REST v3 (/rest/v3) and SOPlanning's REST endpoint (/www/api/endpoint.php). One HttpListener on
' 127.0.0.1; each part keeps its items in memory, seeded from <part>.json in the folder given.
' Start: HostsStandIn.exe PORT SEED_FOLDER
Imports System.IO
Imports System.Net
Imports System.Text

Module Program

    Sub Main(args As String())
        Dim dossier = args(1)
        Dim ecoute As New HttpListener()
        ecoute.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        ecoute.Start()
        Console.WriteLine("pret")
        Do
            Dim ctx = ecoute.GetContext()
            Try
                Dim chemin = ctx.Request.Url.AbsolutePath
                Select Case True
                    Case chemin.StartsWith("/rest/v3")
                        Kizeo.Traiter(ctx, chemin, dossier)
                    Case chemin.StartsWith("/www/api/endpoint.php")
                        SOPlanning.Traiter(ctx, chemin, dossier)
                    Case chemin.StartsWith("/apirest.php")
                        Glpi.Traiter(ctx, dossier)
                    Case Else
                        Repondre(ctx, 404, "{""message"":""inconnu""}")
                End Select
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                Try
                    Repondre(ctx, 500, Newtonsoft.Json.JsonConvert.SerializeObject(ex.Message))
                Catch
                End Try
            End Try
        Loop
    End Sub

    ''' <summary>Envoie la réponse (texte JSON ou octets) et ferme la requête.</summary>
    Public Sub Repondre(ctx As HttpListenerContext, statut As Integer, corps As Object, Optional type As String = "application/json")
        Dim octets As Byte() = If(TypeOf corps Is Byte(), corps, Encoding.UTF8.GetBytes(CStr(corps)))
        ctx.Response.StatusCode = statut
        ctx.Response.ContentType = type
        ctx.Response.ContentLength64 = octets.Length
        ctx.Response.OutputStream.Write(octets, 0, octets.Length)
        ctx.Response.Close()
    End Sub

    ''' <summary>Lit le corps de la requête en texte.</summary>
    Public Function Corps(ctx As HttpListenerContext) As String
        Using r As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
            Return r.ReadToEnd()
        End Using
    End Function

End Module
