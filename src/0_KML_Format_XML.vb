' Describes a small KML-like tree for XmlSerializer. A KML_Document holds a name and a list of
' KML_Placemark. Each placemark carries a name, a description, a KML_PlacemarkStyle wrapping a
' KML_PlacemarkStyleIconStyle with an icon string, and a KML_PlacemarkPoint with a coordinates
' string. The classes hold no logic: a caller fills the tree from the root down and hands the root
' to XmlSerializer, which writes each public property as an element of the same name.
' AnonymousType:=True on each class keeps them from appearing as named types in a generated
' schema.
Imports System.Xml.Serialization

'Format Kml validé : https://www.coordinates-converter.com/fr/validator


'<kml xmlns="http://earth.google.com/kml/2.2"><Document><name>KML Example</name><Placemark> <name>My Home</name> <description>My home is here</description> <Style> <IconStyle> <Icon><img src="http://maps.google.com/mapfiles/kml/pal4/icon57.png"/></Icon> </IconStyle> </Style> <Point> <coordinates>-111.982062,33.33564,0</coordinates> </Point></Placemark></Document></kml>

<Serializable(), _
System.ComponentModel.DesignerCategory("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class KML_Document

    Private nameField As String

    ''' <summary>
    ''' Created with the object, so callers can Add placemarks at once; the setter can still replace
    ''' the list, even with Nothing.
    ''' </summary>
    Private placemarkField As New List(Of KML_Placemark)

    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement on a list writes each item as its own Placemark element directly under the root,
    ''' with no wrapping list element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Placemark")>
    Public Property Placemark() As List(Of KML_Placemark)
        Get
            Return Me.placemarkField
        End Get
        Set(ByVal value As List(Of KML_Placemark))
            Me.placemarkField = value
        End Set
    End Property
End Class

''' <summary>
''' Without XmlRoot, this type appears in the XML under the element name set by the property that
''' holds it.
''' </summary>
<Serializable(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class KML_Placemark

    Private nameField As String

    Private descriptionField As String

    Private styleField As KML_PlacemarkStyle

    Private pointField As KML_PlacemarkPoint

    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    Public Property Style() As KML_PlacemarkStyle
        Get
            Return Me.styleField
        End Get
        Set(ByVal value As KML_PlacemarkStyle)
            Me.styleField = value
        End Set
    End Property

    Public Property Point() As KML_PlacemarkPoint
        Get
            Return Me.pointField
        End Get
        Set(ByVal value As KML_PlacemarkPoint)
            Me.pointField = value
        End Set
    End Property
End Class

<Serializable(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class KML_PlacemarkStyle

    Private iconStyleField As KML_PlacemarkStyleIconStyle

    Public Property IconStyle() As KML_PlacemarkStyleIconStyle
        Get
            Return Me.iconStyleField
        End Get
        Set(ByVal value As KML_PlacemarkStyleIconStyle)
            Me.iconStyleField = value
        End Set
    End Property
End Class

<Serializable(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class KML_PlacemarkStyleIconStyle

    Private iconField As String

    ''' <summary>
    ''' Kept as plain text, so the icon reference is written as the text content of the Icon
    ''' element, with no child elements.
    ''' </summary>
    Public Property Icon() As String
        Get
            Return Me.iconField
        End Get
        Set(ByVal value As String)
            Me.iconField = value
        End Set
    End Property
End Class

<Serializable(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class KML_PlacemarkPoint

    Private coordinatesField As String

    ''' <summary>
    ''' One string holds all values, e.g. "-111.982062,33.33564,0" for longitude, latitude and
    ''' altitude as in the sample above; the caller formats and parses it.
    ''' </summary>
    Public Property coordinates() As String
        Get
            Return Me.coordinatesField
        End Get
        Set(ByVal value As String)
            Me.coordinatesField = value
        End Set
    End Property
End Class
