' Saves a map made from an image file and two locations, loads it back with Map.LoadMap and
' prints what was read. Usage: MappingExample.exe image.jpg "Name,X,Y,Population" "Name,X,Y,Population"
Imports System.Drawing
Imports DataManager
Imports Mapping

Module Program
    Sub Main(args As String())
        Dim m As New Map
        m.MapImage = New Bitmap(args(0))
        m.MetersPerPixel = 250
        For i As Integer = 1 To 2
            Dim f() As String = args(i).Split(","c)
            Dim loc As New LOCATION
            loc.assign(i, f(0), New Point(CInt(f(1)), CInt(f(2))), CInt(f(3)))
            m.Locations.Add(loc)
        Next
        Dim file As String = IO.Path.ChangeExtension(IO.Path.GetTempFileName(), ".map")
        m.SaveMap(file)

        Dim back As New Map
        back.LoadMap(file)
        Console.WriteLine("GUID: {0} (same as saved: {1})", back.MapGUID, back.MapGUID = m.MapGUID)
        Console.WriteLine("Meters per pixel: {0}", back.MetersPerPixel)
        Console.WriteLine("Image: {0} x {1}", back.MapImage.Width, back.MapImage.Height)
        For Each loc As LOCATION In back.Locations
            Console.WriteLine("Location {0} {1} at ({2}, {3}), population {4}", loc.LocationID, loc.Name, loc.Location.X, loc.Location.Y, loc.Population)
        Next
        IO.File.Delete(file)
    End Sub
End Module
