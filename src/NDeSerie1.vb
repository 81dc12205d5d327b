''' <summary>
''' Keeps value, type, subtype, hidden and time in private backing fields behind get/set properties
''' that do no checking, so it behaves like the auto-property classes of the same shape. The
''' properties have no access modifier and are therefore Public; _time and time are declared without
''' a type and so are Object. NDeSerieAncienEquipemen inherits all of it unchanged.
''' </summary>
Public Class NDeSerie1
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

    Private _subtype As String

    Property subtype As String
        Get
            Return _subtype
        End Get
        Set(value As String)
            _subtype = value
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
