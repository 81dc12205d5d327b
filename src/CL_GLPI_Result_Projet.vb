Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports GLPIToolBox_Updater.GLPI_API


''' <summary>
''' Pairs a status code with a single SOPlanning_Project; both setters store the given value
''' unchanged, with no checks.
''' </summary>
Public Class SOPlanning_Result_ProjectID

#Region ""

        Private _status As Integer

        Public Property status() As Integer
            Get
                Return _status
            End Get
            Set(value As Integer)
                _status = value
            End Set
        End Property

    ''' <summary>
    ''' Stays Nothing until data is assigned, so code reading data must allow for a missing project.
    ''' </summary>
    Private _data As SOPlanning_Project

    Public Property data() As SOPlanning_Project
        Get
            Return _data
        End Get
        Set(value As SOPlanning_Project)
            _data = value
        End Set
    End Property


#End Region

End Class

''' <summary>
''' Same status-and-data shape as SOPlanning_Result_ProjectID, except that data holds a list of
''' projects instead of one.
''' </summary>
Public Class SOPlanning_Result_Project

#Region ""

    Private _status As Integer

    Public Property status() As Integer
        Get
            Return _status
        End Get
        Set(value As Integer)
            _status = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until assigned; the setter keeps the caller's list reference, so later changes
    ''' to that list show here.
    ''' </summary>
    Private _data As List(Of SOPlanning_Project)

    Public Property data() As List(Of SOPlanning_Project)
        Get
            Return _data
        End Get
        Set(value As List(Of SOPlanning_Project))
            _data = value
        End Set
    End Property


#End Region

End Class
