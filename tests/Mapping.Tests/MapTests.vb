Imports System.Drawing
Imports DataManager
Imports Mapping
Imports Xunit

Public Class MapTests
    <Fact>
    Public Sub SavedMapLoadsBackWithItsGuidScaleImageAndLocations()
        ' A 30 by 20 bitmap and a scale of 125 are set; the GUID is the map's own and must survive
        ' the round trip unchanged.
        Dim m As New Map With {.MapImage = New Bitmap(30, 20), .MetersPerPixel = 125}
        Dim loc As New LOCATION
        loc.assign(3, "Denver", New Point(4, 5), 700)
        m.Locations.Add(loc)
        ' GetTempFileName creates an empty file, which SaveMap then fills.
        Dim file As String = IO.Path.GetTempFileName()
        m.SaveMap(file)

        Dim back As New Map
        back.LoadMap(file)
        Assert.Equal(m.MapGUID, back.MapGUID)
        Assert.Equal(125L, back.MetersPerPixel)
        Assert.Equal(New Size(30, 20), back.MapImage.Size)
        Assert.Equal("Denver", back.Locations.Single().Name)
        Assert.Equal(New Point(4, 5), back.Locations.Single().Location)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub MapFileHoldingAnotherTypeIsRefused()
        Dim file As String = IO.Path.GetTempFileName()
        Using fs As IO.FileStream = IO.File.Create(file)
            ' Writes a GUID and a Long, then a Hashtable as the third object; LoadMap must reject
            ' such a file with a SerializationException instead of returning.
            Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            bf.Serialize(fs, Guid.NewGuid)
            bf.Serialize(fs, 10L)
            bf.Serialize(fs, New Collections.Hashtable)
        End Using

        Assert.Throws(Of Runtime.Serialization.SerializationException)(Sub() Call New Map().LoadMap(file))
        IO.File.Delete(file)
    End Sub
End Class
