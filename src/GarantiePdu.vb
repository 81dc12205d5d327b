Public Class GarantiePdu
    Private _value As String

    Property value As String
        Get
            Return _value
        End Get
        Set(value As String)
            _value = value
        End Set
    End Property

    Private _type As String

    Property type As String
        Get
            Return _type
        End Get
        Set(value As String)
            _type = value
        End Set
    End Property

    Private _valuesAsArray As String()

    Property valuesAsArray As String()
        Get
            Return _valuesAsArray
        End Get
        Set(value As String())
            _valuesAsArray = value
        End Set
    End Property

    Private _multiple As String

    Property multiple As String
        Get
            Return _multiple
        End Get
        Set(value As String)
            _multiple = value
        End Set
    End Property

    Private _hidden As String

    Property hidden As String
        Get
            Return _hidden
        End Get
        Set(value As String)
            _hidden = value
        End Set
    End Property

    Private _path As String

    Property path As String
        Get
            Return _path
        End Get
        Set(value As String)
            _path = value
        End Set
    End Property

    Private _columns As String

    Property columns As String
        Get
            Return _columns
        End Get
        Set(value As String)
            _columns = value
        End Set
    End Property

    Private _time

    Property time
        Get
            Return _time
        End Get
        Set(value)
            _time = value
        End Set
    End Property
End Class
