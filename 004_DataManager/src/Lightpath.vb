''' <summary>
''' Holds one lightpath: its identifying numbers, its source and destination IDs, its wavelength,
''' and its route as an ordered collection of link and fiber hops. The class and its route
''' collection are both serializable, so the route is serialized with the lightpath.
''' </summary>
<Serializable()> _
Public Class Lightpath
    Private _path As LightpathRouteCollection
    Private _lightpathID As Integer
    Private _sourceID As Integer
    Private _destinationID As Integer
    Private _wavelength As Integer
    Private _identifier As Integer

#Region "Constructors"
    Public Sub New()
        MyBase.New()
        ' Starts with an empty route so callers can add hops through Path without creating a
        ' collection first.
        _path = New LightpathRouteCollection()
    End Sub
#End Region
#Region "Properties"
    Property LightpathID() As Integer
        Get
            Return _lightpathID
        End Get
        Set(ByVal Value As Integer)
            _lightpathID = Value
        End Set
    End Property

    Property SourceID() As Integer
        Get
            Return _sourceID
        End Get
        Set(ByVal Value As Integer)
            _sourceID = Value
        End Set
    End Property

    Property DestinationID() As Integer
        Get
            Return _destinationID
        End Get
        Set(ByVal Value As Integer)
            _destinationID = Value
        End Set
    End Property

    Property Wavelength() As Integer
        Get
            Return _wavelength
        End Get
        Set(ByVal Value As Integer)
            _wavelength = Value
        End Set
    End Property

    Property Identifier() As Integer
        Get
            Return _identifier
        End Get
        Set(ByVal Value As Integer)
            _identifier = Value
        End Set
    End Property

    Property Path() As LightpathRouteCollection
        Get
            Return _path
        End Get
        Set(ByVal Value As LightpathRouteCollection)
            ' Replaces the whole route collection and accepts Nothing, after which Path returns
            ' Nothing.
            _path = Value
        End Set
    End Property
#End Region
End Class
