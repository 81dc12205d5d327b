Imports System.Net.Mail
Imports System.Net

''' <summary>
''' Sends notification mails with the SMTP_* settings, wrapping the given content in a fixed HTML
''' layout.
''' </summary>
Module Courriel

    'Envoi d'un courriel par SMTP
    Public Sub P_Envoi_SMTP(Destinataire As String, strObjet As String, strContenu As String, Optional Destinataire_Copie As String = Nothing, Optional pj As List(Of String) = Nothing)

        ' Any failure is logged with the mail subject and then rethrown, so callers still receive
        ' the exception.
        Try

            'preparation de l envoi
            Using Smtp As New SmtpClient()

            'Identifiants
            Smtp.Credentials = New NetworkCredential(SMTP_User, SMTP_Pwd)
            'Port
            Smtp.Port = SMTP_Port
            'Host
            Smtp.Host = SMTP_Host
            'Activer SSL
            Smtp.EnableSsl = SMTP_SSL

            'corps du message
            Using Mailmessage As New MailMessage()

            'Creation de l'objet du mail
            ' The sender is the SMTP login, so the From address always matches the authenticated
            ' account.
            Mailmessage.From = New MailAddress(SMTP_User)

            'Destinataire unique ou multiple (separateur ;)
            Dim tabTo() As String = Destinataire.Split(";"c)
            ' Each part between semicolons is added as it is; an empty part, such as one left by a
            ' trailing ";", makes Add throw.
            For Each element As String In tabTo
                Mailmessage.[To].Add(element)
            Next

            'Copie destinaire
            If Not IsNothing(Destinataire_Copie) And Destinataire_Copie <> "" Then
                ' Copies follow the same semicolon rule; Nothing or an empty string adds no copy.
                Dim tabCc() As String = Destinataire_Copie.Split(";"c)
                For Each element As String In tabCc
                    Mailmessage.CC.Add(element)
                Next
            End If

            'Objet
            Mailmessage.Subject = strObjet

            'Message Html (True) si le corp du message contient du html
            Mailmessage.IsBodyHtml = True


            'Creation du corp du mail
            Dim Corp As String = "<html><body>
                        <header style=''>
                            <section style='display:inline-block;margin:35px;padding-left:15px;'>
                                <h1 style='color:dimgray;font-size:large;'>" & strObjet & "</h1>
                            </section>
                            <HR align=left size=2 width=100% Noshade color=#70BD95>
                        </header>
                        <section><br>" & strContenu & "<br></section>
                        <footer>
                            <br><br><HR align=left size=2 width=100% Noshade color=#70BD95><br>
                            <em> PS: ce message a &#233t&#233 envoy&#233 automatiquement. Merci de ne pas y r&#233pondre.</em>
                        </footer>
                    </body></html>"

            'Ajout du corp du message
            Mailmessage.Body = Corp


            ' Ajouter des pièces jointes
            If Not IsNothing(pj) Then
                For Each piece In pj
                    ' Paths that do not exist are skipped without error, so the mail still goes
                    ' out without them.
                    If (IO.File.Exists(piece)) Then
                        Mailmessage.Attachments.Add(New Attachment(piece))
                    End If
                Next
            End If

            'envoi du mail
            Smtp.Send(Mailmessage)
            End Using
            End Using

        Catch ex As Exception
            Ecriture_Log("Envoi courriel SMTP '" & strObjet & "'", ex.Message)
            Throw
        End Try
    End Sub

End Module
