Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Filters
Imports PdfSharp.Pdf.IO

Module Fontions_Document

    ''' <summary>
    ''' Permet de créer un docuement au format PDF pour impression
    ''' </summary>
    ''' <param name="titre">Titre du document</param>
    ''' <returns>Retourne le docuement créé</returns>
    Public Function F_Document_Creation(titre As String) As PdfSharp.Pdf.PdfDocument
        Dim Document As PdfSharp.Pdf.PdfDocument = New PdfSharp.Pdf.PdfDocument()
        ' The title goes into the PDF metadata only. Nothing is drawn on a page here.
        Document.Info.Title = titre
        Document.Info.Author = "Jean Dupont"
        Document.Info.Creator = "GLPIToolBox ©"
        Return Document
    End Function

    Public Function F_Document_Lecture(path As String) As PdfSharp.Pdf.PdfDocument
        Dim Document As PdfSharp.Pdf.PdfDocument = PdfReader.Open(path)
        ' A PDF without a form has no /AcroForm entry, so it has no field to show.
        If Not Document.Internals.Catalog.Elements.ContainsKey("/AcroForm") Then Return Document

        ' This shows one blocking message box per form field, so a form with many fields needs as
        ' many clicks.
        For Each Ligne In Document.AcroForm.Fields
            MsgBox(Ligne.ToString)
        Next
        Return Document

    End Function

End Module
