Imports System.Collections
Imports System.Data
Imports System.Drawing
Imports System.IO
Imports DataManager
Imports Xunit

''' <summary>
''' xUnit creates a new instance of this class for each test, so these field initializers give every
''' test its own fresh database.
''' </summary>
Public Class DataManagerTests
    ''' <summary>
    ''' Fields initialise in declaration order, so cs exists before db uses it.
    ''' </summary>
    Private ReadOnly cs As String = ProjectDatabase.Create()
    Private ReadOnly db As New DatabaseAccess(cs)

    Private Shared Function Loc(id As Integer, name As String) As LOCATION
        Dim l As New LOCATION
        ' For example, id 2 gives point (20, 40) and population 1002.
        l.assign(id, name, New Point(id * 10, id * 20), 1000 + id)
        Return l
    End Function

    <Fact>
    Public Sub ElementsAreAddedCountedReadUpdatedAndDeleted()
        ' On an empty table NewID is 0.
        Assert.Equal(0, db.Element.NewID())
        ' The apostrophe in the name checks that text values are stored intact.
        db.Element.Add(New ELEMENT With {.ID = 0, .Name = "O'Hare", .LocationID = 3, .Type = ElementType.OXC})
        db.Element.AddRange(New ArrayList From {
            New ELEMENT With {.ID = 1, .Name = "R1", .LocationID = 1, .Type = ElementType.ACCESS_ROUTER},
            New ELEMENT With {.ID = 5, .Name = "R2", .LocationID = 2, .Type = ElementType.ACCESS_ROUTER}})
        Assert.Equal(2, db.Element.Count(ElementType.ACCESS_ROUTER))
        ' After ids 0, 1 and 5 NewID gives 6, which is one past the highest id, not the row count
        ' of 3.
        Assert.Equal(6, db.Element.NewID())
        Dim e As ELEMENT = db.Element.GetElement(0)
        Assert.Equal("O'Hare", e.Name)
        Assert.Equal(3, e.LocationID)
        db.Element.Update(New ELEMENT With {.ID = 5, .Name = "MUX", .LocationID = 9, .Type = ElementType.MUX})
        Assert.Equal(ElementType.MUX, db.Element.GetElement(5).Type)
        Assert.Equal(9, db.Element.GetElement(5).LocationID)
        db.Element.Delete(1)
        Assert.Equal(0, db.Element.Count(ElementType.ACCESS_ROUTER))
        ' Reading a deleted id throws instead of returning an empty element.
        Assert.ThrowsAny(Of Exception)(Function() db.Element.GetElement(1))
    End Sub

    <Fact>
    Public Sub LinksAreStoredWithWeightOneAndFoundInBothDirections()
        db.Link.Add(New LINK With {.ID = 0, .Source = 1, .Destination = 2, .Weight = 7})
        db.Link.AddRange(New ArrayList From {New LINK With {.ID = 1, .Source = 2, .Destination = 3, .Weight = 4}})
        Assert.Equal(2, db.Link.Count)
        Assert.Equal(2, db.Link.NewID())
        ' The link was added with weight 7 but reads back as 1.
        Assert.Equal(1, db.Link.GetLink(0).Weight)
        ' Link 1 was stored as 2 to 3, and asking for 3 to 2 still finds it.
        Assert.Equal(1, db.Link.GetLinkID(3, 2))
        Assert.Equal(1, db.Link.GetLinkID(2, 3))
        Assert.ThrowsAny(Of Exception)(Function() db.Link.GetLinkID(1, 3))
        ' An unknown link id throws an ArgumentException in particular.
        Assert.Throws(Of ArgumentException)(Function() db.Link.GetLink(42))
        db.Link.Update(New LINK With {.ID = 0, .Source = 5, .Destination = 6, .Weight = 9})
        Dim l As LINK = db.Link.GetLink(0)
        ' Unlike Add, Update keeps the given weight, 9.
        Assert.Equal({5, 6, 9}, {l.Source, l.Destination, l.Weight})
        Dim ds As New DataSet
        db.Link.GetData(ds)
        ' GetData fills a table named BackboneLink.
        Assert.Equal(2, ds.Tables("BackboneLink").Rows.Count)
        db.Link.Delete(0)
        Assert.Equal(1, db.Link.Count)
        db.Link.Clear()
        Assert.Equal(0, db.Link.Count)
    End Sub

    <Fact>
    Public Sub LocationsAreAddedUpdatedReadAndCleared()
        db.Location.Add(Loc(0, "Boston"))
        db.Location.AddRange(New ArrayList From {Loc(1, "Denver"), Loc(2, "Austin")})
        Assert.Equal(3, db.Location.Count)
        Assert.Equal(3, db.Location.NewID())
        db.Location.Update(Loc(1, "Dallas"))
        db.Location.Delete(2)
        Dim ds As New DataSet
        db.Location.GetData(ds)
        Dim t As DataTable = ds.Tables("Location")
        Assert.Equal(2, t.Rows.Count)
        ' Update replaced the name of location 1, and Delete(2) left two rows.
        Assert.Equal("Dallas", t.Select("LocationID = 1")(0)("Name"))
        db.Location.Clear()
        Assert.Equal(0, db.Location.Count)
    End Sub

    <Fact>
    Public Sub AnInsertThatFailsLeavesTheConnectionClosedForTheNextCall()
        db.Element.Add(New ELEMENT With {.ID = 1, .Name = "R1"})
        Assert.ThrowsAny(Of Exception)(Sub() db.Element.Add(New ELEMENT With {.ID = 1, .Name = "R1"}))
        Assert.Equal(2, db.Element.NewID())
        db.Link.Add(New LINK With {.ID = 1})
        Assert.ThrowsAny(Of Exception)(Sub() db.Link.AddRange(New ArrayList From {New LINK With {.ID = 1}}))
        Assert.Equal(2, db.Link.NewID())
        db.Location.Add(Loc(1, "Denver"))
        Assert.ThrowsAny(Of Exception)(Sub() db.Location.AddRange(New ArrayList From {Loc(1, "Denver")}))
        Assert.Equal(2, db.Location.NewID())
        db.Lightpath.Add(New Lightpath With {.LightpathID = 1})
        ' Lightpath.AddRange takes an array, while the other tables take an ArrayList.
        Assert.ThrowsAny(Of Exception)(Sub() db.Lightpath.AddRange({New Lightpath With {.LightpathID = 1}}))
        Assert.Equal(2, db.Lightpath.NewID())
    End Sub

    <Fact>
    Public Sub LightpathsAreStoredWithTheirRoutes()
        Dim lp As New Lightpath With {.LightpathID = 4, .SourceID = 1, .DestinationID = 2, .Wavelength = 3, .Identifier = 9}
        lp.Path.Add(New LightpathRoute With {.LinkID = 7, .Fiber = 1})
        lp.Path.Add(New LightpathRoute With {.LinkID = 8, .Fiber = 2})
        db.Lightpath.Add(lp)
        db.Lightpath.AddRange({New Lightpath With {.LightpathID = 5}})
        Assert.Equal(2, CInt(db.Lightpath.Count))
        Assert.Equal(6, db.Lightpath.NewID())
        ' Each route becomes a row in Path keyed by the lightpath id.
        Assert.Equal(2, db.GetValue("SELECT COUNT(*) FROM Path WHERE LightpathID = 4"))
        Dim changed As New Lightpath With {.LightpathID = 4, .SourceID = 6, .DestinationID = 5, .Wavelength = 2, .Identifier = 1}
        changed.Path.Add(New LightpathRoute With {.LinkID = 9, .Fiber = 3})
        db.Lightpath.Update(changed)
        ' Four fields are packed into digits: source 6, destination 5, wavelength 2 and identifier
        ' 1 give 6000 + 500 + 20 + 1 = 6521, checking all four at once.
        Assert.Equal(6521, db.GetValue("SELECT SrcNodeID * 1000 + DestNodeID * 100 + Wavelength * 10 + Identifier FROM Lightpath WHERE LightpathID = 4"))
        ' Only the new route (link 9, fiber 3) remains, giving 9 × 10 + 3 = 93. The old routes
        ' through links 7 and 8 were replaced.
        Assert.Equal(93, db.GetValue("SELECT SUM(LinkID * 10 + Fiber) FROM Path WHERE LightpathID = 4"))
        ' One Path row in total: lightpath 4's two old routes are gone and lightpath 5 has none.
        Assert.Equal(1, db.GetValue("SELECT COUNT(*) FROM Path"))
        db.Lightpath.Delete(4)
        ' Deleting a lightpath also deletes its routes.
        Assert.Equal(0, db.GetValue("SELECT COUNT(*) FROM Path"))
        Assert.Equal(1, CInt(db.Lightpath.Count))
    End Sub

    <Fact>
    Public Sub DatabaseAccessClearsAndQueries()
        db.Location.Add(Loc(0, "Boston"))
        db.Element.Add(New ELEMENT With {.ID = 0, .Name = "A", .Type = ElementType.OXC})
        Dim lp As New Lightpath With {.LightpathID = 1}
        lp.Path.Add(New LightpathRoute With {.LinkID = 1, .Fiber = 1})
        db.Lightpath.Add(lp)
        ' This clears both Lightpath and Path but leaves Element alone.
        db.ClearLightpaths()
        Assert.Equal(0, db.GetValue("SELECT COUNT(*) FROM Lightpath") + db.GetValue("SELECT COUNT(*) FROM Path"))
        Assert.Equal(1, db.GetValue("SELECT COUNT(*) FROM Element"))
        Dim ds As New DataSet
        db.GetData(ds, "SELECT Name FROM Element")
        ' A data adapter with no table name fills the default table "Table".
        Assert.Equal("A", ds.Tables("Table").Rows(0)(0))
        db.ClearAllData()
        Assert.Equal(0, db.GetValue("SELECT COUNT(*) FROM Element") + db.GetValue("SELECT COUNT(*) FROM Location"))
    End Sub

    <Fact>
    Public Sub ConverterMapsIndexesAndIDs()
        db.Element.AddRange(New ArrayList From {New ELEMENT With {.ID = 10, .Name = "a"}, New ELEMENT With {.ID = 20, .Name = "b"}, New ELEMENT With {.ID = 30, .Name = "c"}})
        db.Link.Add(New LINK With {.ID = 7, .Source = 10, .Destination = 20})
        Dim c As New Converter(cs)
        c.DataToLoad = ConverterLoadTypes.All_Elements
        c.Synchronize()
        ' The indexer gives the id at each position after loading all elements.
        Assert.Equal({10, 20, 30}, {c(0), c(1), c(2)})
        Assert.True(c.Remove(20))
        Assert.False(c.Remove(99))
        ' Removing 20 leaves 10 and 30, so position 1 now holds 30.
        Assert.Equal(30, c.IndexToID(1))
        Assert.Equal(1, c.IDToIndex(30))
        c.Add(40)
        ' Add appends, so 40 lands at position 2.
        Assert.Equal(2, c.IDToIndex(40))
        Assert.True(c.RemoveAt(0))
        ' RemoveAt(0) drops 10, which moves 30 to position 0.
        Assert.Equal(0, c.IDToIndex(30))
        ' An out-of-range position throws IndexOutOfRangeException.
        Assert.Throws(Of IndexOutOfRangeException)(Function() c.RemoveAt(5))

        c.DataToLoad = ConverterLoadTypes.All_Links
        c.Synchronize()
        Assert.Equal(1, c.Count)
        ' All_Links loads link ids, here only 7.
        Assert.Equal(7, c(0))

        c.CustomQuery = "SELECT ID FROM Element WHERE ID > 15 ORDER BY ID DESC"
        c.DataToLoad = ConverterLoadTypes.Custom_Query
        c.Synchronize()
        ' The query's descending order is kept: 30, then 20.
        Assert.Equal({30, 20}, {c(0), c(1)})
        c.CustomQuery = "SELECT ID FROM Element WHERE ID > 100"
        ' A query that returns no rows throws, and the two entries loaded before remain.
        Assert.Throws(Of ArgumentException)(Sub() c.Synchronize())
        Assert.Equal(2, c.Count)
        ' A value outside the enum is rejected by the setter.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() c.DataToLoad = CType(7, ConverterLoadTypes))
    End Sub
End Class
