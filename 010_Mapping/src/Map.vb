Imports System.IO

Public Class Map
    Private _MapImage As New Bitmap(1, 1)
    Private _MapGUID As System.Guid = Guid.NewGuid

    ''' <summary>
    '''     Meters per pixel.
    ''' </summary>
    Private _MetersPerPixel As Long
    Private _Locations As New List(Of DataManager.LOCATION)

    Public Property MapImage() As Bitmap
        Get
            Return _MapImage
        End Get
        Set(ByVal value As Bitmap)
            _MapImage = value
        End Set
    End Property
    Public Property MetersPerPixel() As Long
        Get
            Return _MetersPerPixel
        End Get
        Set(ByVal value As Long)
            _MetersPerPixel = CLng(value)
        End Set
    End Property
    Public Property MapGUID() As System.Guid
        Get
            Return _MapGUID
        End Get
        Set(ByVal value As System.Guid)
            _MapGUID = value
        End Set
    End Property
    Public Property Locations() As List(Of DataManager.LOCATION)
        Get
            Return _Locations
        End Get
        Set(ByVal value As List(Of DataManager.LOCATION))
            _Locations = value
        End Set
    End Property

    Public Sub LoadMap(ByVal path As String)
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim fs As System.IO.FileStream = File.OpenRead(path)

        With bf
            MapGUID = CType(.Deserialize(fs), System.Guid)
            MetersPerPixel = DirectCast(.Deserialize(fs), Long)
            MapImage = CType(.Deserialize(fs), Bitmap)
            Locations = CType(.Deserialize(fs), List(Of DataManager.LOCATION))
        End With

        fs.Close()
    End Sub
    Public Sub SaveMap(ByVal path As String)
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim fs As System.IO.FileStream = File.Create(path)

        fs.Seek(0, SeekOrigin.End)
        With bf
            .Serialize(fs, MapGUID)
            .Serialize(fs, MetersPerPixel)
            .Serialize(fs, MapImage)
            .Serialize(fs, Locations)
        End With

        fs.Close()
    End Sub
End Class
