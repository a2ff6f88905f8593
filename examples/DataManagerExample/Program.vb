' Creates a project database from DataManager's schema script in the folder given on the
' command line, fills it through DatabaseAccess and prints what the library reads back.
Imports System.IO
Imports DataManager

Module Program
    Sub Main(args As String())
        ' With no argument, the database goes in the current directory.
        Dim folder As String = If(args.Length > 0, args(0), ".")
        Dim file As String = Path.Combine(folder, "project.db")
        ' Removing an earlier file makes every run start from an empty database, so the ids
        ' printed at the end start over.
        If IO.File.Exists(file) Then IO.File.Delete(file)
        Dim cs As String = "Data Source=" & file & ";Version=3"
        Using cn As New Mono.Data.Sqlite.SqliteConnection(cs)
            cn.Open()
            Using cmd = cn.CreateCommand()
                ' schema.sql is read from the program's own folder, not from the target folder.
                cmd.CommandText = IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql"))
                cmd.ExecuteNonQuery()
            End Using
        End Using

        Dim db As New DatabaseAccess(cs)
        Dim loc As New LOCATION
        loc.assign(db.Location.NewID(), "Boston", New Drawing.Point(10, 20), 650000)
        db.Location.Add(loc)
        ' The same LOCATION instance is reassigned and added a second time for Denver.
        loc.assign(db.Location.NewID(), "Denver", New Drawing.Point(300, 40), 700000)
        db.Location.Add(loc)
        Dim types() As ElementType = {ElementType.OXC, ElementType.ACCESS_ROUTER, ElementType.OXC}
        For i As Integer = 0 To types.Length - 1
            ' LocationID alternates 0, 1, 0 through i Mod 2, and the names are E0, E1 and E2.
            db.Element.Add(New ELEMENT With {.ID = db.Element.NewID(), .Name = "E" & i, .LocationID = i Mod 2, .Type = types(i)})
        Next
        db.Link.Add(New LINK With {.ID = db.Link.NewID(), .Source = 0, .Destination = 2, .Weight = 5})

        For Each t As ElementType In [Enum].GetValues(GetType(ElementType))
            Console.WriteLine("{0}: {1}", t, db.Element.Count(t))
        Next
        Console.WriteLine("Links: {0}", db.Link.Count)
        ' Source and destination are swapped compared with the link added above (0 to 2).
        Console.WriteLine("Link between 2 and 0: {0}", db.Link.GetLinkID(2, 0))
        Console.WriteLine("Next IDs: location {0}, element {1}, link {2}", db.Location.NewID(), db.Element.NewID(), db.Link.NewID())
    End Sub
End Module
