Imports System.IO
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

' J16 : étiquette PDF et lecture d'un formulaire PDF.
Public Class DocumentsTests

    ''' <summary>
    ''' Builds a one-page label, saves it, then reopens the saved file with PdfSharp so the page
    ''' size, content stream and embedded font are checked as written rather than as held in memory.
    ''' </summary>
    <Fact>
    Public Sub J16_Une_Page_Etiquette_En_Roboto()
        ' The file is deleted right after it is reopened, before the page assertions run, so
        ' failures in those assertions do not leave it in the temp folder.
        Dim fichier = Path.Combine(Path.GetTempPath(), "etiquette_j16.pdf")
        Dim document = F_Document_Creation("Etiquettes")
        ' The last argument is the inventory number: the content check below expects it drawn as
        ' text with "INV" in front.
        P_Page_Etiquette(document, "networkequipment", "12", "000123")
        document.Save(fichier)
        ' F_Document_Lecture lit aussi un PDF sans formulaire.
        Assert.Equal(1, F_Document_Lecture(fichier).PageCount)

        ' Import mode gives read access to the pages and their resources, which the checks below
        ' walk through.
        Dim relu = PdfReader.Open(fichier, PdfDocumentOpenMode.Import)
        File.Delete(fichier)
        Assert.Equal("Etiquettes", relu.Info.Title)
        Assert.Equal(1, relu.PageCount)
        Dim page = relu.Pages(0)
        ' xUnit compares the doubles to one decimal place, so small rounding in the
        ' point-to-millimetre conversion still passes.
        Assert.Equal(64, page.Width.Millimeter, 1)
        Assert.Equal(19, page.Height.Millimeter, 1)
        ' CreateSingleContent merges the page's content streams, and UnfilteredValue gives the raw
        ' operators, so text and image placements can be searched as ASCII.
        Dim contenu = System.Text.Encoding.ASCII.GetString(page.Contents.CreateSingleContent().Stream.UnfilteredValue)
        Assert.Contains("(INV000123)", contenu)
        ' Le logo et le QR code sont dessinés à leur taille à 96 dpi et dans la page : les 70 pixels du QR code font 52,5 pt.
        Dim images = Text.RegularExpressions.Regex.Matches(contenu, "q ([\d.]+) 0 0 ([\d.]+) ([\d.-]+) ([\d.-]+) cm /I\d+ Do Q").Cast(Of Text.RegularExpressions.Match)().
            Select(Function(m) Enumerable.Range(1, 4).Select(Function(i) Double.Parse(m.Groups(i).Value, Globalization.CultureInfo.InvariantCulture)).ToArray()).ToList()
        ' Each match of the pattern is an image drawn with a scale-and-translate matrix, turned
        ' into [width, height, x, y] in points; exactly two are expected, and the QR code is the
        ' second.
        Assert.Equal(2, images.Count)
        ' At 96 dpi one pixel is 72/96 pt, so 70 px × 0.75 = 52.5 pt, for both width and height.
        Assert.Equal({52.5, 52.5}, images(1).Take(2))
        ' Each image box must start at zero or more and end within the page width and height, all
        ' in points.
        Assert.All(images, Sub(i) Assert.True(i(2) >= 0 AndAlso i(3) >= 0 AndAlso i(2) + i(0) <= page.Width.Point AndAlso i(3) + i(1) <= page.Height.Point))
        ' Single() fails unless the page has exactly one font resource, so all text on the label
        ' uses that one font.
        Dim police = page.Resources.Elements.GetDictionary("/Font").Elements.Values.Cast(Of PdfSharp.Pdf.Advanced.PdfReference)().Single().Value
        ' Embedded subset fonts carry a tag before "+", which is why only the end of the name is
        ' compared.
        Assert.EndsWith("+Roboto,Bold", CType(police, PdfDictionary).Elements.GetName("/BaseFont"))
        ' /FontFile2 in the descriptor means the TrueType font program itself is embedded in the
        ' file.
        Assert.True(CType(police, PdfDictionary).Elements.GetDictionary("/FontDescriptor").Elements.ContainsKey("/FontFile2"))
    End Sub

    <Fact>
    Public Sub J16_Lecture_D_Un_Formulaire_Montre_Chaque_Champ_Et_Rend_Le_Document()
        ' Un formulaire de deux champs texte, fait avec PDFsharp.
        Dim fichier = Path.Combine(Path.GetTempPath(), "formulaire_j16.pdf")
        Dim source As New PdfDocument()
        source.AddPage()
        Dim champs As New PdfArray(source)
        ' Each "name=value" pair is split on "=": index 0 becomes the field title /T, index 1 its
        ' value /V.
        For Each nomValeur In {"Nom=Dupont", "Ville=Lyon"}
            Dim champ As New PdfDictionary(source)
            champ.Elements("/FT") = New PdfName("/Tx")
            champ.Elements("/T") = New PdfString(nomValeur.Split("="c)(0))
            champ.Elements("/V") = New PdfString(nomValeur.Split("="c)(1))
            ' The field must be added as an indirect object before its Reference can be placed in
            ' the /Fields array.
            source.Internals.AddObject(champ)
            champs.Elements.Add(champ.Reference)
        Next
        Dim formulaire As New PdfDictionary(source)
        formulaire.Elements("/Fields") = champs
        source.Internals.AddObject(formulaire)
        ' Without /AcroForm in the catalog a reader sees no form, and no boxes would be shown.
        source.Internals.Catalog.Elements("/AcroForm") = formulaire.Reference
        source.Save(fichier)

        ' Chaque champ est montré dans une boîte de message, fermée ici à son ouverture.
        Dim messages As Integer = 0
        ' The WinForms timer ticks on the UI thread; each message box runs a modal loop that pumps
        ' messages, so Tick still fires while F_Document_Lecture is blocked and closes the box.
        Using minuteur As New Timer With {.Interval = 50}
            AddHandler minuteur.Tick, Sub()
                                          ' ToList copies the modal forms first, since closing one
                                          ' changes Application.OpenForms during the loop.
                                          For Each boite In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                              messages += 1
                                              boite.Close()
                                          Next
                                      End Sub
            minuteur.Start()
            Dim document = F_Document_Lecture(fichier)
            ' Stopped as soon as reading returns, so later ticks cannot count dialogs opened
            ' elsewhere.
            minuteur.Stop()
            File.Delete(fichier)

            Assert.Equal(2, messages)
            ' Les champs sont lus dans leurs dictionnaires : PdfTextField voudrait la police Courier New.
            Dim lus = document.AcroForm.Fields.Elements.Select(Function(r) CType(CType(r, PdfSharp.Pdf.Advanced.PdfReference).Value, PdfDictionary))
            ' The "/T=/V" pairs read back must match the source pairs in the same order.
            Assert.Equal({"Nom=Dupont", "Ville=Lyon"}, lus.Select(Function(c) c.Elements.GetString("/T") & "=" & c.Elements.GetString("/V")))
        End Using
    End Sub

End Class
