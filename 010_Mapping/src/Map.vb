Imports System.IO

Public Class Map
    ''' <summary>
    ''' Starts as a one-pixel placeholder until LoadMap or the setter supplies a real image.
    ''' </summary>
    Private _MapImage As New Bitmap(1, 1)
    ''' <summary>
    ''' Each new Map gets a fresh identifier; LoadMap replaces it with the one stored in the file.
    ''' </summary>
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
            _MetersPerPixel = value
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

    ''' <summary>
    ''' Reads four objects in exactly the order SaveMap writes them: identifier, scale, image,
    ''' locations. Changing the order on either side makes these casts throw.
    ''' </summary>
    Public Sub LoadMap(ByVal path As String)
        ' The binder limits which types the file may name, so deserialization fails with a
        ' SerializationException on anything else.
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter With {.Binder = New MapFileBinder}

        Using fs As System.IO.FileStream = File.OpenRead(path)
            With bf
                MapGUID = CType(.Deserialize(fs), System.Guid)
                MetersPerPixel = DirectCast(.Deserialize(fs), Long)
                MapImage = CType(.Deserialize(fs), Bitmap)
                Locations = CType(.Deserialize(fs), List(Of DataManager.LOCATION))
            End With
        End Using
    End Sub
    ''' <summary>
    '''     Lets a map file name only the types that SaveMap writes.
    ''' </summary>
    Private Class MapFileBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        ''' <summary>
        ''' Any new type added to the saved data must be listed here, or LoadMap rejects files
        ''' containing it.
        ''' </summary>
        Private Shared ReadOnly MapTypes As Type() = {GetType(Guid), GetType(Long), GetType(Bitmap), GetType(Point), _
            GetType(List(Of DataManager.LOCATION)), GetType(DataManager.LOCATION), GetType(DataManager.LOCATION())}

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' Only the full type name is compared; the assembly name passed in is ignored.
            Dim found As Type = MapTypes.FirstOrDefault(Function(t) t.FullName = typeName)
            If found Is Nothing Then Throw New System.Runtime.Serialization.SerializationException("Not a map file type: " & typeName)
            Return found
        End Function
    End Class
    ''' <summary>
    ''' Writes the same four values LoadMap expects, in matching order.
    ''' </summary>
    Public Sub SaveMap(ByVal path As String)
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim fs As System.IO.FileStream = File.Create(path)

        ' File.Create empties any existing file, so seeking to the end leaves the position at
        ' zero.
        fs.Seek(0, SeekOrigin.End)
        With bf
            .Serialize(fs, MapGUID)
            .Serialize(fs, MetersPerPixel)
            .Serialize(fs, MapImage)
            .Serialize(fs, Locations)
        End With

        ' Closing flushes the buffered bytes to disk.
        fs.Close()
    End Sub
End Class
