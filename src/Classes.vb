''' <summary>
''' Plain data classes with no behaviour, mirroring one form-submission record: Datum carries the
''' submission's identifiers, timestamps, author and recipient details, and nests a Fields object
''' that gives each form field its own small class. Most values, including times and flags, are held
''' as String, so any parsing or comparison falls to the caller. Property names keep their lowercase
''' underscore spelling, so renaming one changes the name any name-based serializer binds it to.
''' </summary>
Public Class Datum
    Public Property id As String

    Public Property record_number As String

    Public Property form_id As String

    Public Property user_id As String

    Public Property create_time As String

    Public Property update_time As String

    ''' <summary>
    ''' Typed As Object, like start_time, end_time, direction and recipient_id, so readers must
    ''' check for Nothing and convert the value at runtime.
    ''' </summary>
    Public Property update_user_id As Object

    Public Property update_answer_time As String

    Public Property start_time As Object

    Public Property end_time As Object

    Public Property direction As Object

    Public Property recipient_id As Object

    Public Property history As String

    Public Property form_unique_id As String

    Public Property origin_answer As String

    Public Property answer_time As String

    Public Property user_name As String

    Public Property last_name As String

    Public Property first_name As String

    Public Property phone As String

    Public Property email As String

    Public Property login As String

    Public Property update_user_name As String

    Public Property recipient_name As String

    ''' <summary>
    ''' Stays Nothing until assigned, so readers of any field must check it before going deeper.
    ''' </summary>
    Public Property fields As Fields
End Class
''' <summary>
''' Each form field gets its own type, even where two share identical members, so one field's shape
''' can change without touching another.
''' </summary>
Public Class Fields
    Public Property informations_generales As InformationsGenerales

    Public Property type_d_intervention As TypeDIntervention

    Public Property n_de_ticket As NDeTicket

    Public Property id_ticket As IdTicket

    Public Property n_de_projet As NDeProjet

    Public Property id_projet As IdProjet

    Public Property client_maintenance As ClientMaintenance

    Public Property client_travaux As ClientTravaux

    Public Property adresse_address As AdresseAddress

    Public Property adresse_zip As AdresseZip

    Public Property adresse_city As AdresseCity

    Public Property geolocalisation_latitude As GeolocalisationLatitude

    Public Property geolocalisation_longitude As GeolocalisationLongitude

    Public Property equipements As Equipements

    Public Property equipements1 As Equipements1

    Public Property conclusion_de_l_intervention As ConclusionDeLIntervention

    Public Property etat_ticket As EtatTicket

    Public Property devis_a_faire1 As DevisAFaire1

    Public Property motif_attente As MotifAttente

    Public Property raison_d_attente As RaisonAttente

    Public Property etat_chantier As EtatChantier

    Public Property commentaire_compte_rendu As CommentaireCompteRendu

    Public Property photo2 As Photo2

    Public Property date_et_heure_de_fin_d_interv As DateEtHeureDeFinDInterv

    Public Property duree_de_l_intervention As DureeDeLIntervention
End Class
''' <summary>
''' A choice field that keeps both a single value string and valuesAsArray, and nothing here keeps
''' the two in step; hidden is a String, so test it as text.
''' </summary>
Public Class TypeDIntervention
    Public Property value As String

    Public Property type As String

    Public Property valuesAsArray As String()

    Public Property choice_type As String

    Public Property hidden As String

    Public Property time As Object
End Class
''' <summary>
''' Same members as NDeProjet, kept as a separate type so either can change alone.
''' </summary>
Public Class NDeTicket
    Public Property value As String

    Public Property type As String

    Public Property valuesAsArray As String()

    Public Property multiple As String

    Public Property hidden As String

    Public Property path As String

    Public Property columns As String

    ''' <summary>
    ''' Untyped like the other time members; its runtime type is not fixed by this class.
    ''' </summary>
    Public Property time As Object
End Class
Public Class NDeProjet
    Public Property value As String

    Public Property type As String

    Public Property valuesAsArray As String()

    Public Property multiple As String

    Public Property hidden As String

    Public Property path As String

    Public Property columns As String

    Public Property time As Object
End Class
