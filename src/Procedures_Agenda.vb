Imports System.Reflection

Module Procedures_Agenda

    ''' <summary>
    ''' Permet de créer un fichier .VCF à partir d'un objet CONTACT
    ''' </summary>
    ''' <param name="chemin">Emplacement et nom du fichier</param>
    ''' <param name="contact">objet INFO_CONTACT en entrée</param>
    Public Sub P_Creation_VCard(chemin As String, contact As Variable_Agenda.INFO_Contact)

        ' The file is named after first and last name, and an existing card with that name is
        ' overwritten. Text is written in the system ANSI code page rather than UTF-8.
        Dim SW As New System.IO.StreamWriter(chemin & "\" & contact.Prenom & " " & contact.Nom & ".vcf", False, System.Text.Encoding.Default)

        SW.WriteLine("BEGIN:VCARD")
        SW.WriteLine("VERSION:2.1")
        ' The N field order is family;given;additional;prefix, so the civility goes in the prefix
        ' slot.
        SW.WriteLine("N;LANGUAGE=fr:" & contact.Nom & ";" & contact.Prenom & ";;" & contact.Civilite)
        SW.WriteLine("FN:" & contact.Prenom & " " & contact.Nom)
        SW.WriteLine("ORG:" & contact.Societe)
        SW.WriteLine("TITLE:" & contact.Fonction)
        SW.WriteLine("TEL;WORK;VOICE:" & contact.Telephone)
        SW.WriteLine("TEL;CELL;VOICE:" & contact.Portable)
        SW.WriteLine("X-MS-OL-DEFAULT-POSTAL-ADDRESS:0")
        SW.WriteLine("EMAIL;WORK;PREF;INTERNET:" & contact.Courriel)
        ' Write is used instead of WriteLine, so the file ends without a trailing line break.
        SW.Write("END:VCARD")

        SW.Close()

        SW = Nothing

    End Sub

    ''' <summary>
    ''' Permet de créer un fichier .ICS à partir d'un objet RDV (RDV)
    ''' </summary>
    ''' <param name="chemin">Emplacement et nom du fichier.ICS</param>
    ''' <param name="rendezvous">Objet RDV en entrée</param>
    Public Sub P_Creation_ICS(chemin As String, rendezvous As Variable_Agenda.INFO_RDV)

        ' The title is also the file name, so it must hold only characters allowed in a path.
        Dim SW As New System.IO.StreamWriter(chemin & "\" & rendezvous.Titre & ".ics", False, System.Text.Encoding.UTF8)

        SW.WriteLine("BEGIN:VCALENDAR")
        SW.WriteLine("VERSION:2.0")
        SW.WriteLine("BEGIN:VEVENT")
        ' Texte échappé selon la RFC 5545 (\ ; , et sauts de ligne en \n)
        SW.WriteLine("SUMMARY:" & (rendezvous.Titre & "").Replace("\", "\\").Replace(";", "\;").Replace(",", "\,"))
        SW.WriteLine("DESCRIPTION:" & (rendezvous.Description & "").Replace("\", "\\").Replace(";", "\;").Replace(",", "\,").Replace(vbCrLf, "\n").Replace(vbCr, "\n").Replace(vbLf, "\n"))
        If rendezvous.Journee = True Then
            SW.WriteLine("DTSTART;VALUE=DATE:" & Format(rendezvous.Debut, "yyyyMMdd"))
            ' An all-day DTEND is exclusive in iCalendar, so one day is added: Fin on day 4 gives
            ' a DTEND of day 5.
            SW.WriteLine("DTEND;VALUE=DATE:" & Format(DateAdd(DateInterval.Day, 1, rendezvous.Fin), "yyyyMMdd"))
        Else
            ' Times carry no Z or TZID, so calendar readers take them as local time.
            SW.WriteLine("DTSTART:" & Format(rendezvous.Debut, "yyyyMMddTHHmmss"))
            SW.WriteLine("DTEND:" & Format(rendezvous.Fin, "yyyyMMddTHHmmss"))
        End If
        SW.WriteLine("END:VEVENT")
        SW.Write("END:VCALENDAR")

        SW.Close()

        SW = Nothing

    End Sub

End Module
