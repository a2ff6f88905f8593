Imports System.Drawing
Imports System.IO
Imports Mapping
Imports Xunit

Public Class MainFormTests
    <Fact>
    Public Sub BrowseThenSaveWritesAMapThatLoadsBack()
        ' Each run works in a fresh folder named by a new GUID, so files from other runs never
        ' collide.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim jpeg As String = Path.Combine(folder, "area.jpg")
        Using bmp As New Bitmap(40, 30)
            bmp.Save(jpeg, Imaging.ImageFormat.Jpeg)
        End Using
        Dim form As New MapCreator.MainForm
        form.Show()
        ' The GUID the form shows on opening is kept, to check that it is the one written into the
        ' saved map.
        Dim shownGuid As String = form.txtGUID.Text
        Assert.True(Guid.TryParse(shownGuid, Nothing))

        ' While the driver is in scope, the browse click receives this JPEG path; the 40 by 30
        ' size check shows the picture came from it.
        Using driver As New DialogDriver With {.FileName = jpeg}
            form.cmdBrowse.PerformClick()
        End Using
        Assert.Equal(New Size(40, 30), form.picMain.BackgroundImage.Size)

        ' The scale is typed as text; the reloaded map must hold it as the Long 12.
        form.txtMpP.Text = "12"
        Dim mapFile As String = Path.Combine(folder, "area.map")
        Using driver As New DialogDriver With {.FileName = mapFile}
            form.cmdSave.PerformClick()
            Assert.Contains("The map has been saved.", driver.Shown.Single())
        End Using

        Dim back As New Map
        back.LoadMap(mapFile)
        Assert.Equal(shownGuid, back.MapGUID.ToString())
        Assert.Equal(12L, back.MetersPerPixel)
        Assert.Equal(New Size(40, 30), back.MapImage.Size)

        ' Close must dispose the form, not just hide it.
        form.cmdClose.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub
End Class
