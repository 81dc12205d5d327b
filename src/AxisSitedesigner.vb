''' <summary>
''' Describes, as plain nested classes with get/set properties and no logic, a site-design document:
''' one root holds project metadata and a flat list of child entries. Child is a single wide shape
''' for every kind of entry, with a type string and many optional fields, and camera settings nest
''' under Properties, Camera, Filter and ProfileOverride. The recording, scenario, storage, audio
''' and zipstream classes are reused both directly on Child and inside ProfileOverride, so both
''' places share one layout. No constructor sets defaults, so unset reference properties stay
''' Nothing.
''' </summary>
Public Class AxisSiteDesigner

    ''' <summary>
    ''' Root of a document: version and type fields, exactly one Project, and every other entry kept
    ''' flat in children rather than nested by owner.
    ''' </summary>
    Public Class ASDPX_Document
        Public Property fileVersion As Integer
        Public Property fileType As String
        Public Property application As String
        Public Property project As Project
        ''' <summary>
        ''' Nothing until assigned, since nothing creates the list, so callers must check it before
        ''' looping.
        ''' </summary>
        Public Property children As List(Of Child)
    End Class

    ''' <summary>
    ''' Integer, Boolean and Date properties here are not nullable, so an unset value reads as 0,
    ''' False or the default Date and cannot be told apart from a real zero.
    ''' </summary>
    Public Class Project
        Public Property archived As Boolean
        Public Property defaultProfile As String
        Public Property installationPiaLocationId As Integer
        Public Property name As String
        Public Property notes As String
        Public Property state As String
        Public Property unitSystem As String
        Public Property powerCalcMethod As String
        Public Property temperatureScale As String
        Public Property customInstallationHeight As Integer
        Public Property creationDate As Date
        Public Property entityVersion As Integer
        ''' <summary>
        ''' An array here, while Child.path is a List(Of String), so code handling both paths must
        ''' treat the two types separately.
        ''' </summary>
        Public Property path As String()
        Public Property type As String
        Public Property updatedDate As Date
        Public Property bandwidthVersion As Integer
        Public Property projectZipSetting As Integer
        Public Property projectDbOrigin As String
        Public Property lastExportedDate As Date
        Public Property _id As String
        Public Property _rev As String
    End Class

    ''' <summary>
    ''' One class covers every entry kind; which fields are filled depends on the type string, and
    ''' nothing here checks that they match.
    ''' </summary>
    Public Class Child
        Public Property type As String
        Public Property path As List(Of String)
        Public Property name As String
        Public Property mapType As String
        Public Property blockers As Object()
        Public Property location As Location
        Public Property locked As Boolean
        Public Property creationDate As Date
        Public Property updatedDate As Date
        Public Property entityVersion As Integer
        Public Property _id As String
        Public Property _rev As String
        Public Property description As String
        Public Property notes As String
        ''' <summary>
        ''' Nullable, so Nothing means the value is absent, while 0 is a real value; the same holds
        ''' for quantity, height, msrpToQuoteMargin, systemDefined and days.
        ''' </summary>
        Public Property productId As Integer?
        Public Property properties As Properties
        Public Property quantity As Integer?
        Public Property color As String
        Public Property floorPlanId As String
        Public Property height As Integer?
        Public Property labelOffset As LabelOffset
        ''' <summary>
        ''' Each Sensor carries its own Settings and Target, so an entry with several sensors holds
        ''' a separate aim for each.
        ''' </summary>
        Public Property sensors As Sensor()
        Public Property panRange As PanRange
        Public Property parentId As String
        Public Property childId As String
        Public Property relationType As String
        Public Property scenario As Scenario
        Public Property triggeredRecording As TriggeredRecording
        Public Property continuousRecording As ContinuousRecording
        Public Property liveView As LiveView
        Public Property storage As Storage
        Public Property audio As Audio
        Public Property zipstream As Zipstream
        Public Property pricesByPartNumber As PricesByPartNumber
        Public Property customItemPrices As CustomItemPrices
        Public Property header As String
        Public Property footer As String
        Public Property msrpToQuoteMargin As Integer?
        Public Property systemDefined As Boolean?
        Public Property start As String
        ''' <summary>
        ''' Brackets are needed because End is a reserved word in Visual Basic; the property is
        ''' still named end.
        ''' </summary>
        Public Property [end] As String
        Public Property days As Integer?
    End Class

    Public Class Location
        Public Property lat As Double
        Public Property lng As Double
    End Class

    ''' <summary>
    ''' Inside the outer class, the bare name Environment means the nested class below, not
    ''' System.Environment, which must be fully qualified there.
    ''' </summary>
    Public Class Properties
        Public Property camera As Camera
        Public Property accessory As Accessory
        Public Property environment As Environment
    End Class

    Public Class LabelOffset
        Public Property x As Double
        Public Property y As Double
    End Class

    Public Class Sensor
        ''' <summary>
        ''' Integer IDs, not strings like _id, so they default to 0 when unset.
        ''' </summary>
        Public Property parentPiaDeviceId As Integer
        Public Property isVirtual As Boolean
        Public Property sensorId As Integer
        Public Property settings As Settings
        Public Property target As Target
    End Class

    Public Class PanRange
        ''' <summary>
        ''' Uses the same Target shape as Sensor: distance, height and horizontalAngle as Doubles.
        ''' </summary>
        Public Property target As Target
    End Class

    ''' <summary>
    ''' Reused by Child.scenario and ProfileOverride.scenario, so a change here changes both.
    ''' </summary>
    Public Class Scenario
        Public Property scenarioId As String
        Public Property sceneDetails As Integer
        Public Property nightLighting As Integer
        Public Property lightStart As String
        Public Property lightEnd As String
    End Class

    Public Class TriggeredRecording
        Public Property frameRate As Integer
        Public Property compression As Integer
        Public Property dayMotion As Integer
        Public Property dayTriggerTime As Integer
        Public Property nightMotion As Integer
        Public Property nightTriggerTime As Integer
        ''' <summary>
        ''' String here, while ContinuousRecording and LiveView declare schedule As Object, so code
        ''' reading all three cannot treat schedule as one type.
        ''' </summary>
        Public Property schedule As String
        Public Property videoEncoding As String
        Public Property resolution As String
    End Class

    Public Class ContinuousRecording
        Public Property frameRate As Integer
        Public Property compression As Integer
        Public Property dayMotion As Integer
        Public Property dayTriggerTime As Integer
        Public Property nightMotion As Integer
        Public Property nightTriggerTime As Integer
        Public Property schedule As Object
        Public Property videoEncoding As String
        Public Property resolution As String
        ''' <summary>
        ''' Only the continuous-recording settings carry this flag; the triggered and live-view
        ''' classes have no matching property.
        ''' </summary>
        Public Property useAverageBitrate As Boolean
    End Class

    Public Class LiveView
        Public Property frameRate As Integer
        Public Property compression As Integer
        Public Property dayMotion As Integer
        Public Property dayTriggerTime As Integer
        Public Property nightMotion As Integer
        Public Property nightTriggerTime As Integer
        Public Property schedule As Object
        Public Property videoEncoding As String
        Public Property resolution As String
    End Class

    Public Class Storage
        Public Property retentionTime As Integer
    End Class

    Public Class Audio
        Public Property liveViewEnabled As Boolean
        Public Property recordingEnabled As Boolean
    End Class

    Public Class Zipstream
        Public Property gopDefault As Integer
        Public Property gopMax As Integer
        Public Property gopMode As String
        Public Property zipStrength As Integer
        Public Property fpsMode As String
        Public Property useProjectSetting As Boolean
        Public Property minDynamicFps As Integer
    End Class

    ''' <summary>
    ''' Has no members, so an instance records only whether the value exists, not its content; the
    ''' same holds for CustomItemPrices, Accessory and Environment.
    ''' </summary>
    Public Class PricesByPartNumber
    End Class

    Public Class CustomItemPrices
    End Class

    Public Class Camera
        Public Property filter As Filter
        Public Property associatedProfile As String
        ''' <summary>
        ''' Holds the same seven setting types that Child exposes directly, so one copy of settings
        ''' can sit on the entry and another in its camera profile.
        ''' </summary>
        Public Property profileOverride As ProfileOverride
    End Class

    Public Class Accessory
    End Class

    Public Class Environment
    End Class

    Public Class Settings
        ''' <summary>
        ''' Double here, while Filter.horizontalFov is an Integer, so moving a value from Settings
        ''' to Filter must convert it and drop any fraction.
        ''' </summary>
        Public Property horizontalFov As Double
        Public Property corridorFormat As Boolean
    End Class

    Public Class Target
        Public Property distance As Double
        Public Property height As Double
        Public Property horizontalAngle As Double
    End Class

    Public Class Filter
        ''' <summary>
        ''' Object arrays hold untyped elements, so callers must cast each item; the same holds for
        ''' cameraTypes, sensorUnitTypes and applications.
        ''' </summary>
        Public Property lightConditions As Object()
        Public Property corridorFormat As Boolean
        Public Property distanceToTarget As Double
        Public Property cameraTypes As Object()
        Public Property sensorUnitTypes As Object()
        Public Property horizontalFov As Integer
        Public Property installationHeight As Integer
        Public Property pixelDensity As Integer
        Public Property targetHeight As Double
        Public Property outdoor As Boolean
        Public Property panoramaMode As Boolean
        Public Property applications As Object()
        Public Property isSceneFilterActive As Boolean
        Public Property isFilterChanged As Boolean
    End Class

    ''' <summary>
    ''' Every member is a class, so each group left unset stays Nothing and must be checked before
    ''' its fields are read.
    ''' </summary>
    Public Class ProfileOverride
        Public Property scenario As Scenario
        Public Property continuousRecording As ContinuousRecording
        Public Property triggeredRecording As TriggeredRecording
        Public Property liveView As LiveView
        Public Property storage As Storage
        Public Property zipstream As Zipstream
        Public Property audio As Audio
    End Class

End Class
