' Keeps the open map and its locations in a shared list and mirrors that list into Main's grid and
' onto picMain as clickable pushpins. Delete renumbers the list so each LocationID equals its
' index, which keeps getNewID returning the next free ID. UpdateList redraws both the grid and the
' pins. Each pin's Tag holds its list index, which picLoc_Click reads back. Load_Map replaces the
' list with the loaded map's locations.
Imports Mapping
Imports DataManager
Module modMain
    Public CurrentMap As Map
    Public lstLocations As New List(Of LOCATION)
    Public Function getNewID() As Integer
        ' IDs match positions, so the count is the next free ID, e.g. 3 locations give ID 3.
        Return lstLocations.Count
    End Function
    ''' <summary>
    ''' After RemoveAt, later items shift down, so every ID is reset to its new index, e.g. removing
    ''' index 1 from IDs 0,1,2 leaves IDs 0,1.
    ''' </summary>
    Public Sub Delete(ByVal index As Integer)
        lstLocations.RemoveAt(index)
        For I = 0 To lstLocations.Count - 1
            Dim dummy As LOCATION = lstLocations(I)
            ' The item is copied out, changed and written back, so the new ID is kept even when
            ' LOCATION is a value type.
            dummy.LocationID = I
            lstLocations(I) = dummy
        Next
    End Sub
    Public Sub UpdateList()
        With Main.dGridMain
            .RowCount = lstLocations.Count
            For I = 0 To lstLocations.Count - 1
                .Rows(I).Cells(0).Value = lstLocations(I).LocationID
                .Rows(I).Cells(1).Value = lstLocations(I).Name
                .Rows(I).Cells(2).Value = lstLocations(I).Population
                .Rows(I).Cells(3).Value = lstLocations(I).Location.X
                .Rows(I).Cells(4).Value = lstLocations(I).Location.Y
            Next
        End With
        DrawLocations()
    End Sub
    Public Sub DrawLocations()
        Dim I As Integer
        With Main.picMain
            ' Removes the old pins first, so redrawing does not stack duplicates.
            .Controls.Clear()
            For Each Loc As LOCATION In lstLocations
                Dim pic As New PictureBox
                pic.Image = My.Resources.pushpin
                pic.Tag = I
                ' Shifts the pin 16 pixels left and up from the stored point.
                pic.Location = Loc.Location - New Point(16, 16)
                pic.Size = My.Resources.pushpin.Size()
                pic.BackColor = Color.Transparent
                AddHandler pic.Click, AddressOf picLoc_Click
                .Controls.Add(pic)
                I += 1
            Next
        End With
    End Sub

    Private Sub picLoc_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim msg As String = ""
        ' Reads the index set in DrawLocations, so a pin still shows the right entry only until
        ' the list changes without a redraw.
        Dim I As Integer = CInt(CType(sender, PictureBox).Tag)
        msg = String.Format("ID: {0}{1}Name: {2}", lstLocations(I).LocationID, vbNewLine, lstLocations(I).Name)
        MessageBox.Show(msg, "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Sub Load_Map(ByVal Path As String)
        CurrentMap = New Map
        With CurrentMap
            .LoadMap(Path)
            Main.picMain.Size = .MapImage.Size
            Main.picMain.BackgroundImage = .MapImage
            Main.picPreview.BackgroundImage = .MapImage
            Main.txtGUID.Text = .MapGUID.ToString.ToUpper
            Main.txtScale.Text = .MetersPerPixel
            lstLocations = New List(Of LOCATION)
            ' The list becomes the map's own Locations object, not a copy.
            lstLocations = .Locations
        End With
    End Sub
End Module
