' Gathers standalone helpers with no shared state. They cover a membership test in a
' comma-separated list, a lookup in a DataTable through a sorted DataView, and accent removal by
' Unicode decomposition. They also build a French hours-and-minutes phrase from a second count and
' remove HTML tags, with optional line-break and entity conversion.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Module Fonctions_Divers

#Region "F_IN"

    ''' <summary>
    ''' An empty list counts as a match for any value, and so does Nothing, since VB string equality
    ''' treats Nothing as empty. Items are split on commas without trimming, so "b" is not found in
    ''' "a, b", whose second item is " b".
    ''' </summary>
    Function F_IN(ByVal valeur As String, ByVal liste As String) As Boolean
        '**************************************************************
        'But : Test si une valeur fait partie d'une liste
        '**************************************************************

        'Vérifications
        If liste = "" Then Return True

        'Recherche rapide
        Dim listeElements() As String = liste.Split(",")
        For Each element In listeElements
            If valeur = element Then Return True
        Next
        Return False
    End Function

#End Region

#Region "F_SearchTable"
    ''' <summary>
    ''' Sorting the view on the search column is what FindRows searches by. Each matching row
    ''' overwrites the result, so the value from the last row returned wins, and no match returns an
    ''' empty string.
    ''' </summary>
    Function F_SearchTable(src_table As DataTable, scr_colomn_search As String, src_item_search As String, scr_item_return As String) As String
        '***********************************************************************************
        'But   : Cherche une valeur dans une table
        '***********************************************************************************
        Dim v_return_value As String = ""

        Dim v_fitered_table As DataView = New DataView(src_table)

        v_fitered_table.Sort = scr_colomn_search & " ASC"
        Dim v_found_rows() As DataRowView = v_fitered_table.FindRows(src_item_search)
        For Each v_rows In v_found_rows
            v_return_value = v_rows(scr_item_return).ToString
        Next

        Return v_return_value
    End Function
#End Region

#Region "F_RemoveDiacritics"
    ''' <summary>
    ''' FormD splits an accented letter into its base letter plus a combining mark, e.g. "é" into
    ''' "e" and U+0301. The marks are dropped and FormC recombines the rest, so "Éléphant" becomes
    ''' "Elephant". Letters with no decomposition, such as "ø" or "æ", are kept.
    ''' </summary>
    Function F_RemoveDiacritics(ByVal stIn As String) As String
        '******************************************************************************************
        'But   : RETIRE LES ACCENTS
        '******************************************************************************************
        Dim stFormD As String = stIn.Normalize(NormalizationForm.FormD)
        Dim sb As New StringBuilder()

        For Each ch As Char In stFormD
            Dim uc As UnicodeCategory = Char.GetUnicodeCategory(ch)
            If uc <> UnicodeCategory.NonSpacingMark Then
                sb.Append(ch)
            End If
        Next

        Return (sb.ToString().Normalize(NormalizationForm.FormC))
    End Function
#End Region

#Region "F_SecondesToHeuresMinutes"
    ''' <summary>
    ''' Example: 3725 seconds give 1 hour and 2 minutes, returned as "1 heure et 2 minutes".
    ''' Leftover seconds are dropped, and input under 60 or negative yields an empty string.
    ''' </summary>
    Function F_SecondesToHeuresMinutes(ByVal secondes As Integer) As String
        '******************************************************************************************
        'But   : CONVERTIT DES SECONDES EN HEURES ET MINUTES
        '******************************************************************************************
        Dim Heures As Integer = secondes \ 3600
        ' Integer division truncates, so 3725 - 3600 = 125 gives 2 minutes and the last 5 seconds
        ' are lost.
        Dim Minutes As Integer = (secondes - Heures * 3600) \ 60
        Dim temp As String = ""

        If Heures > 0 Then temp = CStr(Heures) & " heure"
        ' Whole hours with no minutes keep a trailing space, e.g. "2 heures ".
        If Heures > 1 Then
            temp = temp & "s "
        ElseIf Heures > 0 Then
            temp = temp & " "
        End If
        ' "et " is inserted only when an hour part exists, so 60 seconds give "1 minute" and 3660
        ' give "1 heure et 1 minute".
        If Minutes > 0 Then temp = CStr(temp & IIf(Heures > 0, "et ", "") & Minutes & " minute")
        If Minutes > 1 Then temp = temp & "s"

        Return temp
    End Function
#End Region

#Region "F_StripTags"

    Function F_StripTags(ByVal sTexte As String, Optional ByVal bConvertirAccents As Boolean = False, Optional ByVal bConvertirSautsDeLigne As Boolean = False) As String
        '**************************************************************************************
        'But   : SUPPRIME LES BALISES HTML D'UN TEXTE
        '**************************************************************************************

        Dim sResultat As String

        ' Only these exact spellings become line feeds; variants such as "<Br>" or "<br/>" are
        ' removed by the tag pass below without leaving a line break.
        If bConvertirSautsDeLigne Then
            'Multi-ligne
            sTexte = sTexte.Replace("<br>", vbLf)
            sTexte = sTexte.Replace("<br />", vbLf)
            sTexte = sTexte.Replace("</li>", vbLf)
            sTexte = sTexte.Replace("</p>", vbLf)
            sTexte = sTexte.Replace("<BR>", vbLf)
            sTexte = sTexte.Replace("<BR />", vbLf)
            sTexte = sTexte.Replace("</LI>", vbLf)
            sTexte = sTexte.Replace("</P>", vbLf)
        End If

        ' Deletes every run from "<" up to the next ">", whatever it contains, so "a <b>x</b> c"
        ' gives "a x c"; a "<" with no later ">" is left in place.
        sResultat = System.Text.RegularExpressions.Regex.Replace(sTexte, "<[^>]+>", "")

        ' Entities are decoded after tags are stripped, so an encoded tag such as "&lt;b&gt;" ends
        ' up as "<b>" in the result.
        If bConvertirAccents Then
            'Traitement des accents
            sResultat = sResultat.Replace("&acute;", "'")

            ' Named entities are replaced one by one and case-sensitively, which is why upper and
            ' lower forms each need their own line; numeric forms like "&#233;" and names not
            ' listed stay as written.
            sResultat = sResultat.Replace("&agrave;", "à")
            sResultat = sResultat.Replace("&Agrave;", "À")
            sResultat = sResultat.Replace("&aacute;", "á")
            sResultat = sResultat.Replace("&Aacute;", "Á")
            sResultat = sResultat.Replace("&acirc;", "â")
            sResultat = sResultat.Replace("&Acirc;", "Â")
            sResultat = sResultat.Replace("&atilde;", "ã")
            sResultat = sResultat.Replace("&Atilde;", "Ã")
            sResultat = sResultat.Replace("&auml;", "ä")
            sResultat = sResultat.Replace("&Auml;", "Ä")
            sResultat = sResultat.Replace("&aring;", "å")
            sResultat = sResultat.Replace("&Aring;", "Å")
            sResultat = sResultat.Replace("&aelig;", "æ")
            sResultat = sResultat.Replace("&AElig;", "Æ")

            sResultat = sResultat.Replace("&egrave;", "è")
            sResultat = sResultat.Replace("&Egrave;", "È")
            sResultat = sResultat.Replace("&eacute;", "é")
            sResultat = sResultat.Replace("&Eacute;", "É")
            sResultat = sResultat.Replace("&ecirc;", "ê")
            sResultat = sResultat.Replace("&Ecirc;", "Ê")
            sResultat = sResultat.Replace("&euml;", "ë")
            sResultat = sResultat.Replace("&Euml;", "Ë")

            sResultat = sResultat.Replace("&igrave;", "ì")
            sResultat = sResultat.Replace("&Igrave;", "Ì")
            sResultat = sResultat.Replace("&iacute;", "í")
            sResultat = sResultat.Replace("&Iacute;", "Í")
            sResultat = sResultat.Replace("&icirc;", "î")
            sResultat = sResultat.Replace("&Icirc;", "Î")
            sResultat = sResultat.Replace("&iuml;", "ï")
            sResultat = sResultat.Replace("&Iuml;", "Ï")

            sResultat = sResultat.Replace("&ograve;", "ò")
            sResultat = sResultat.Replace("&Ograve;", "Ò")
            sResultat = sResultat.Replace("&oacute;", "ó")
            sResultat = sResultat.Replace("&Oacute;", "Ó")
            sResultat = sResultat.Replace("&ocirc;", "ô")
            sResultat = sResultat.Replace("&Ocirc;", "Ô")
            sResultat = sResultat.Replace("&otilde;", "õ")
            sResultat = sResultat.Replace("&Otilde;", "Õ")
            sResultat = sResultat.Replace("&ouml;", "ö")
            sResultat = sResultat.Replace("&Ouml;", "Ö")
            sResultat = sResultat.Replace("&oslash;", "ø")
            sResultat = sResultat.Replace("&Oslash;", "Ø")

            sResultat = sResultat.Replace("&ugrave;", "ù")
            sResultat = sResultat.Replace("&Ugrave;", "Ù")
            sResultat = sResultat.Replace("&uacute;", "ú")
            sResultat = sResultat.Replace("&Uacute;", "Ú")
            sResultat = sResultat.Replace("&ucirc;", "û")
            sResultat = sResultat.Replace("&Ucirc;", "Û")
            sResultat = sResultat.Replace("&uuml;", "ü")
            sResultat = sResultat.Replace("&Uuml;", "Ü")

            sResultat = sResultat.Replace("&ntilde;", "ñ")
            sResultat = sResultat.Replace("&Ntilde;", "Ñ")
            sResultat = sResultat.Replace("&ccedil;", "ç")
            sResultat = sResultat.Replace("&Ccedil;", "Ç")

            sResultat = sResultat.Replace("&yacute;", "ý")
            sResultat = sResultat.Replace("&Yacute;", "Ý")

            sResultat = sResultat.Replace("&szlig;", "ß")

            sResultat = sResultat.Replace("&laquo;", "«")
            sResultat = sResultat.Replace("&raquo;", "»")

            sResultat = sResultat.Replace("&lt;", "<")
            sResultat = sResultat.Replace("&gt;", ">")
            sResultat = sResultat.Replace("&quot;", """")

            sResultat = sResultat.Replace("&para;", "¶")
            sResultat = sResultat.Replace("&copy;", "©")
            ' &nbsp; is turned into an ordinary space, not U+00A0.
            sResultat = sResultat.Replace("&nbsp;", " ")
            ' &amp; en dernier, pour qu'un "&amp;eacute;" donne "&eacute;" et non "é".
            sResultat = sResultat.Replace("&amp;", "&")
        End If

        Return sResultat
    End Function
#End Region

End Module
