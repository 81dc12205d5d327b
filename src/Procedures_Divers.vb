' Helper routines for the desktop side: starting a path through a Process with error reporting,
' giving a Windows Forms form and every nested control a common look, and adding a 64 × 19 mm
' label page to a PDF document. Form styling sets the form's own properties and then hands its
' control collection to the control pass. The control pass walks the control tree recursively and
' takes colours, fonts and border sizes from shared values defined elsewhere. The label page draws
' a logo, a QR code built by F_QRCode_Generation and the inventory number. Its font comes from a
' PDFsharp font resolver, which is installed on the first call.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports Newtonsoft.Json.Linq
Imports PdfSharp.Drawing

Module Procedures_Divers

    ''' <summary>
    ''' Starts whatever the path names and returns nothing, so callers learn of a failure only
    ''' through the message box and the log.
    ''' </summary>
    Public Sub P_Ouvrir_ExeRepFile(chemin As String)
        ' Disposing the Process object at End Using releases only the local handle; a program that
        ' has started keeps running on its own.
        Using Start As New Process

        Try
            Start.StartInfo.FileName = chemin
            Start.Start()
        Catch erreur As Exception
            MsgBox(erreur.Message, vbCritical, My.Application.Info.AssemblyName)
            Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, "Erreur ouverture")
            ' The generic "Erreur ouverture" entry is always logged; the exception text goes to
            ' the log only when the DEBUG_Appli setting is True, though the user always sees it.
            If My.Settings.DEBUG_Appli = True Then
                Ecriture_Log(System.Reflection.MethodBase.GetCurrentMethod().Name, erreur.Message)
            End If
        End Try
        End Using

    End Sub

    Public Sub P_Personalisation_IU(formulaire As Form)

        ' Whatever the Tag, both branches end with a white background.
        If formulaire.Tag = "Main" Then
            formulaire.BackColor = Color.White
        Else
            formulaire.BackColor = Color.White
        End If

        ' GrowOnly lets the form enlarge to fit its controls but never shrink below its designed
        ' size.
        formulaire.AutoSize = True
        formulaire.AutoSizeMode = AutoSizeMode.GrowOnly
        formulaire.AutoScaleMode = AutoScaleMode.Dpi
        ' Minimum and maximum are both taken from the size at this moment, so the user cannot
        ' resize the form and any later automatic growth is capped at that size.
        formulaire.MaximumSize = formulaire.Size
        formulaire.MinimumSize = formulaire.Size

        ' Parcours tous les contrôles du formulaire (y compris les contrôles imbriqués)
        P_Personalisation_CTRL(formulaire.Controls)

    End Sub

    ''' <summary>
    ''' Styles each control by its exact runtime type name, then recurses into its children, so
    ''' controls inside panels, group boxes and tab pages are reached at any depth. Within a type,
    ''' the Tag string picks a variant, and a Tag matching none of the listed strings falls to Case
    ''' Else.
    ''' </summary>
    Public Sub P_Personalisation_CTRL(liste_controles As Control.ControlCollection)

        ' Modifie certaines propriétés des contrôles
        For Each ctrl As Control In liste_controles

            ' Matching on GetType().Name means a class derived from a listed type gets no styling
            ' unless its own name has a case, as Control_CButton does; its children are still
            ' visited.
            Select Case ctrl.GetType().Name
                Case "Label"
                    Dim Controle As Label = ctrl
                    ' Transparent is set before the Tag switch so a branch can still override it,
                    ' as Saisie does with the input background colour.
                    Controle.BackColor = Color.Transparent
                    Select Case ctrl.Tag ' Vous pouvez aussi définir un autre critère de sélection si besoin
                        Case "Titre"
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police_Titre
                        Case "Titre1"
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police_Titre1
                        Case "Citation"
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police_Citation
                        Case "Saisie"
                            Controle.BackColor = Texte_Couleur_BackIU
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police
                        Case "Avertissement"
                            Controle.ForeColor = Texte_Couleur_Avertissement
                            Controle.Font = Texte_Police_Avertissement
                        Case Else
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police
                    End Select

                Case "CheckBox"
                    Dim Controle As CheckBox = ctrl
                    Controle.BackColor = Color.Transparent
                    Select Case ctrl.Tag ' Vous pouvez aussi définir un autre critère de sélection si besoin
                        Case "Titre1"
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police_Titre1
                        Case "Citation"
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police_Citation
                        Case Else
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police
                    End Select

                Case "RadioButton"
                    Dim Controle As RadioButton = ctrl
                    ' Radio buttons get a solid white background rather than Transparent.
                    Controle.BackColor = Color.White
                    Select Case ctrl.Tag ' Vous pouvez aussi définir un autre critère de sélection si besoin
                        Case "Titre1"
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police_Titre1
                        Case "Citation"
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police_Citation
                        Case Else
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police
                    End Select
                Case "Button"
                    Dim Controle As Button = ctrl
                    ' Border width comes from the shared settings, except for Sans, which forces a
                    ' 1-pixel black border and replaces the transparent background set here with
                    ' white.
                    Controle.BackColor = Color.Transparent

                    Select Case ctrl.Tag ' Vous pouvez aussi définir un autre critère de sélection si besoin
                        Case "Petit"
                            Controle.FlatStyle = FlatStyle.Flat
                            Controle.FlatAppearance.BorderColor = Bordure_Couleur
                            Controle.FlatAppearance.BorderSize = Bordure_Taille_Petite
                        Case "Sans"
                            Controle.FlatStyle = FlatStyle.Flat
                            Controle.FlatAppearance.BorderColor = Color.Black
                            Controle.FlatAppearance.BorderSize = 1
                            Controle.BackColor = Color.White
                        Case Else
                            Controle.FlatStyle = FlatStyle.Flat
                            Controle.FlatAppearance.BorderColor = Bordure_Couleur
                            Controle.FlatAppearance.BorderSize = Bordure_Taille
                    End Select

                Case "Control_CButton"
                    Dim Controle As Control_CButton = ctrl
                    Controle.BackColor = Color.Transparent
                    ' The FlatAppearance border is zeroed, and the colour, width and corner radius
                    ' go to the Button_Border properties instead: radius 4 for Petit, 8 for the
                    ' other variants.
                    Controle.FlatAppearance.BorderColor = Nothing
                    Controle.FlatAppearance.BorderSize = 0

                    Select Case ctrl.Tag ' Vous pouvez aussi définir un autre critère de sélection si besoin
                        Case "Petit"
                            Controle.FlatStyle = FlatStyle.Flat
                            Controle.Button_BorderColor = Bordure_Couleur
                            Controle.Button_BorderSize = Bordure_Taille_Petite
                            Controle.Button_BorderRadius = 4
                        Case "Sans"
                            Controle.FlatStyle = FlatStyle.Flat
                            Controle.Button_BorderColor = Bordure_Couleur
                            Controle.Button_BorderSize = 1
                            Controle.BackColor = Color.White
                            Controle.Button_BorderRadius = 8
                        Case Else
                            Controle.FlatStyle = FlatStyle.Flat
                            Controle.Button_BorderColor = Bordure_Couleur
                            Controle.Button_BorderSize = Bordure_Taille
                            Controle.Button_BorderRadius = 8
                    End Select

                Case "TextBox"
                    Dim Controle As TextBox = ctrl

                    ' Every variant gets the input background and a single-line border; Citation
                    ' differs by using the plain text colour and the quotation font instead of the
                    ' UI ones.
                    Select Case ctrl.Tag ' Vous pouvez aussi définir un autre critère de sélection si besoin
                        Case "Citation"
                            Controle.BackColor = Texte_Couleur_BackIU
                            Controle.BorderStyle = BorderStyle.FixedSingle
                            Controle.ForeColor = Texte_Couleur
                            Controle.Font = Texte_Police_Citation
                        Case "Mini"
                            Controle.BackColor = Texte_Couleur_BackIU
                            Controle.BorderStyle = BorderStyle.FixedSingle
                            Controle.ForeColor = Texte_Couleur_IU
                            Controle.Font = Texte_Police_Mini
                        Case Else
                            Controle.BackColor = Texte_Couleur_BackIU
                            Controle.BorderStyle = BorderStyle.FixedSingle
                            Controle.ForeColor = Texte_Couleur_IU
                            Controle.Font = Texte_Police_IU
                    End Select

                ' Masked text boxes have no Tag variants and always receive the default text box
                ' look.
                Case "MaskedTextBox"
                    Dim Controle As MaskedTextBox = ctrl
                    Controle.BackColor = Texte_Couleur_BackIU
                    Controle.BorderStyle = BorderStyle.FixedSingle
                    Controle.ForeColor = Texte_Couleur_IU
                    Controle.Font = Texte_Police_IU

                ' A group box caption takes the Titre1 font; the recursive call below then
                ' restyles its children.
                Case "GroupBox"
                    Dim Controle As GroupBox = ctrl
                    Controle.BackColor = Color.Transparent
                    Controle.ForeColor = Texte_Couleur
                    Controle.Font = Texte_Police_Titre1

                Case "ComboBox"
                    Dim Controle As ComboBox = ctrl
                    ' Petit opens a 100-pixel drop-down list; every other ComboBox opens a
                    ' 400-pixel list.
                    Select Case ctrl.Tag
                        Case "Petit"
                            Controle.BackColor = Texte_Couleur_BackIU
                            Controle.FlatStyle = FlatStyle.Popup
                            Controle.DropDownWidth = 100
                            Controle.ForeColor = Texte_Couleur_IU
                            Controle.Font = Texte_Police_IU
                        Case Else
                            Controle.BackColor = Texte_Couleur_BackIU
                            Controle.FlatStyle = FlatStyle.Popup
                            Controle.DropDownWidth = 400
                            Controle.ForeColor = Texte_Couleur_IU
                            Controle.Font = Texte_Police_IU
                    End Select

                Case "StatusStrip"
                    Dim Controle As StatusStrip = ctrl
                    Controle.BackColor = Color.Transparent

                Case "ToolStripStatusLabel"
                    ctrl.BackColor = Color.Transparent
                    ctrl.ForeColor = Texte_Couleur
                    ctrl.Font = Texte_Police_Citation

                Case "ProgressBar"
                    ctrl.BackColor = Color.White

                Case "DataGridView"
                    ' Cell text takes the UI font through DefaultCellStyle, while the grid's own
                    ' Font gets the plain text font.
                    Dim Controle As DataGridView = ctrl
                    Controle.DefaultCellStyle.Font = Texte_Police_IU
                    Controle.DefaultCellStyle.ForeColor = Texte_Couleur
                    Controle.Font = Texte_Police

                Case "NumericUpDown"
                    Dim Controle As NumericUpDown = ctrl
                    Controle.Font = Texte_Police_IU
                    Controle.ForeColor = Texte_Couleur

                Case "DateTimePicker"
                    Dim Controle As DateTimePicker = ctrl
                    Controle.Font = Texte_Police_IU
                    Controle.ForeColor = Texte_Couleur

                ' Tab controls and their pages both get white, matching the white form background.
                Case "TabControl"
                    Dim Controle As TabControl = ctrl
                    Controle.Font = Texte_Police_IU
                    Controle.ForeColor = Texte_Couleur
                    Controle.BackColor = Color.White

                Case "TabPage"
                    Dim Controle As TabPage = ctrl
                    Controle.Font = Texte_Police_IU
                    Controle.ForeColor = Texte_Couleur
                    Controle.BackColor = Color.White

            End Select

            ' Si le contrôle a des enfants, appelez récursivement cette méthode pour les traiter également
            If ctrl.HasChildren Then
                ' Children are styled after their parent, so a child whose type is listed ends up
                ' with its own settings instead of keeping the parent's font or colour.
                P_Personalisation_CTRL(ctrl.Controls)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Procedure de réalisation d'une étiquette en cas d'inventaire importé
    ''' </summary>
    ''' <param name="document">Document PDF</param>
    ''' <param name="glpi_categorie">Catégorie de l'actif dans GLPI = Ordinateur, Imprimante...</param>
    ''' <param name="glpi_id">Numéro ID de GLPI</param>
    ''' <param name="glpi_inventaire">Numéro d'inventaire attribué (codage EQI)</param>
    Public Sub P_Page_Etiquette(document As PdfSharp.Pdf.PdfDocument, glpi_categorie As String, glpi_id As String, glpi_inventaire As String)


        ' Setup d'une police (le résolveur cherche son fichier parmi les polices de la machine)
        If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then PdfSharp.Fonts.GlobalFontSettings.FontResolver = New Police_Resolveur()
        ' The resolver has to be installed before the first XFont is created, which is why the
        ' check comes first; Roboto 14 pt bold must be found by that resolver for the text to
        ' render.
        Dim font = New PdfSharp.Drawing.XFont("Roboto", 14, PdfSharp.Drawing.XFontStyleEx.Bold)

        'Setup du QR code à intégrer
        Using QR_code As Image = Fonctions_QRCode.F_QRCode_Generation("https://glpitoolbox.example/qr.php?item=" & Replace(glpi_categorie, "networkequipment", "network") & "&id=" & glpi_id, 70, 70)

        'Création pdf
        Dim page = document.AddPage

        'Taille de page 2.6 pouces x 0.7 pouce ou 64mm x 19mm
        page.Height = PdfSharp.Drawing.XUnit.FromMillimeter(19)
        ' In points, the page is 64 mm ≈ 181.4 pt wide and 19 mm ≈ 53.9 pt high. The text
        ' rectangle starts at x 40, y 30 and measures 181.4 − 50 = 131.4 by 53.9 − 30 = 23.9 pt,
        ' so CenterLeft puts the number's vertical centre near y 41.9 pt, against the left edge at
        ' x 40.
        page.Width = XUnit.FromMillimeter(64)
        ' The graphics, the two image streams and the QR bitmap are released by the nested Using
        ' blocks only after the text is drawn, in reverse order of opening.
        Using gfx = PdfSharp.Drawing.XGraphics.FromPdfPage(page)

        '-----------------------------------
        ' ---------Ajout du logo
        '-----------------------------------
        Using image_stream_logo As MemoryStream = New MemoryStream()
        ' The bitmap resource is written as PNG into memory so PDFsharp can load it as an XImage.
        ' It is placed 5 pt from the left and 4 pt from the top at its size at 96 dpi (pixels x
        ' 72 / 96 pt), since the PNG may carry no resolution and PDFsharp would then take 72 dpi.
        My.Resources.MELBEDEX_ZALLAREL_QR.Save(image_stream_logo, Imaging.ImageFormat.Png)
        Dim image_logo As XImage = XImage.FromStream(image_stream_logo)
        gfx.DrawImage(image_logo, 5, 4, image_logo.PixelWidth * 72 / 96, image_logo.PixelHeight * 72 / 96)


        '--------------------------------------
        ' ---------Ajout du QR code
        '--------------------------------------
        Using image_stream_QR As MemoryStream = New MemoryStream() 'Permet de convertir le QR_Code image en image supportée par le module PDF
        ' The ZXing bitmap goes through a PNG in memory, the same route as the logo, because
        ' DrawImage here takes a PDFsharp XImage rather than a System.Drawing image.
        QR_code.Save(image_stream_QR, Imaging.ImageFormat.Png)
        Dim image_QR As XImage = XImage.FromStream(image_stream_QR)
        ' The QR is generated at 70 × 70 pixels and drawn at 70 × 72 / 96 = 52.5 pt square. Its
        ' left edge sits at 181.4 − 55 = 126.4 pt, so it reaches about 178.9 pt, and from y 1 to
        ' 53.5 pt it stays within the 53.9 pt page height.
        gfx.DrawImage(image_QR, page.Width.Point - 55, 1, image_QR.PixelWidth * 72 / 96, image_QR.PixelHeight * 72 / 96)

        '------------------------------------
        '-------Ajout du texte
        '------------------------------------
        gfx.DrawString("INV" & glpi_inventaire, font, XBrushes.Black,
                  New XRect(40, 30, page.Width.Point - 50, page.Height.Point - 30),
                  XStringFormats.CenterLeft)
        End Using
        End Using
        End Using
        End Using
    End Sub

End Module
