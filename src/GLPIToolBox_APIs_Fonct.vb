Imports Newtonsoft.Json
Imports RestSharp
Imports System.Data.OleDb

''' <summary>
''' Data shapes for JSON payloads: a generic wrapper around a data value, and a session with its
''' token.
''' </summary>
Public Class RootObject(Of T)
    Public Property data As T
End Class

Public Class GLPI_Session
    Public Property session_token As String
    Public Property session As Session
End Class
