''' <summary>
''' Aggregates one record's fields, one auto-property per field, each typed by its own class.
''' Several share a shape: Marque3 and NatureDeLEquipement carry valuesAsArray, while
''' NomDeLEquipement carries subtype. There is no logic and no default, so any unassigned field is
''' Nothing, and callers must check for that before reading value or time. Property names are
''' lowercase with underscores, unlike the type names, so any name-based mapping onto them depends
''' on that exact spelling.
''' </summary>
Public Class Value
    Public Property intervention As Intervention
    Public Property preventive As Preventive
    Public Property infos_apsad As InfosApsad
    Public Property nature_de_l_equipement As NatureDeLEquipement
    Public Property type_d_equipement As TypeDEquipement
    Public Property id_type_equipement As IdTypeEquipement
    Public Property nom_de_l_equipement As NomDeLEquipement
    Public Property marque3 As Marque3
    Public Property modele As Modele
    Public Property modele1 As Modele1
    Public Property modele2 As Modele2
    Public Property modele3 As Modele3
    Public Property modele4 As Modele4
    Public Property garantie_ordinateur As GarantieOrdinateur
    Public Property garantie_peripherique As GarantiePeripherique
    Public Property garantie_mat_reseau As GarantieMatReseau
    Public Property garantie_pdu As GarantiePdu
    Public Property n_de_serie_ancien_equipemen As NDeSerieAncienEquipemen
    Public Property n_de_serie1 As NDeSerie1
    Public Property adresse_ip As AdresseIp
    Public Property encodage As Encodage
    Public Property fluidite As Fluidite
    Public Property controle_mecanique As ControleMecanique
    Public Property controle_image As ControleImage
    Public Property type_de_pose As TypeDePose
    Public Property accessibilite As Accessibilite
    Public Property transmission As Transmission
    Public Property vue_d_ensemble As VueDEnsemble
    Public Property vue_camera_fixation As VueCameraFixation
    Public Property vues_restituees_par_la_camera As VuesRestitueesParLaCamera
    Public Property date_et_heure_de_pose As DateEtHeureDePose
End Class
