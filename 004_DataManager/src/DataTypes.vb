Imports System.Drawing
Public Enum ElementType
    OXC = 0
    ACCESS_ROUTER = 1
    BACKBONE_ROUTER = 2
    MUX = 3
    REGENERATOR = 4
    AMPLIFIER = 5
End Enum
''' <summary>
''' Converter.DataToLoad accepts only these three values and throws for any other number.
''' </summary>
Public Enum ConverterLoadTypes
    All_Elements = 0
    All_Links = 1
    Custom_Query = 2
End Enum
''' <summary>
''' Structures are value types, so assigning one copies all of its fields.
''' </summary>
<Serializable()> _
Public Structure LINK
    Public ID As Integer            'Identifies position in array
    Public Source As Integer        'Links source element
    Public Destination As Integer   'Links destination element
    Public Weight As Integer        'Weight of link
End Structure
<Serializable()> _
Public Structure ELEMENT
    Public ID As Integer            'Identifies position in array
    Public Name As String           'Element Name
    Public LocationID As Integer    'Position element resides at
    Public Type As ElementType      'Type of design (OXC, Router, etc....)
End Structure
<Serializable()> _
Public Structure LOCATION
    Public LocationID As Integer    'Identifies position in array
    Public Name As String           'Name of location
    Public Location As Point        'Position element resides at
    Public Population As Integer    'Population of city
    ''' <summary>
    ''' Sets all four fields in one call.
    ''' </summary>
    Public Sub assign(ByVal id As Integer, ByVal Loc_Name As String, ByVal Loc_Cordinates As Point, ByVal Pop As Integer)
        Me.LocationID = id
        Me.Name = Loc_Name
        Me.Location = Loc_Cordinates
        Me.Population = Pop

    End Sub
End Structure
<Serializable()> _
Public Structure PLACEMENT
    ''' <summary>
    ''' Fields declared with Dim in a Structure are Public.
    ''' </summary>
    Dim ElementID As Integer
    Dim ViewID As Integer
    Dim X As Integer
    Dim Y As Integer
End Structure
''' <summary>
''' Equality compares both LinkID and Fiber, so IndexOf, Contains and Remove in
''' LightpathRouteCollection match only on both values.
''' </summary>
<Serializable()> _
Public Structure LightpathRoute
    Dim LinkID As Integer
    Dim Fiber As Integer

End Structure
