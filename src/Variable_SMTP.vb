''' <summary>
''' Server settings read by P_Envoi_SMTP; SMTP_User is also each message's From address.
''' </summary>
Module Variable_SMTP

#Region "VARIABLE SMTP"

    Public SMTP_Host As String = "SSL0.ovh.net"
    Public SMTP_Port As Integer = 587
    Public SMTP_SSL As Boolean = True

    Public SMTP_User As String = "maintenance@societe.example"
    Public SMTP_Pwd As String = "<SMTP_PASSWORD>"


#End Region


End Module
