' Builds a map file from a JPEG: loading the form creates a new Map and shows its GUID, Browse
' puts a chosen image into picMain's background, and Save asks for a .map path. SaveMap then
' copies that background image and the meters-per-pixel text into the same Map before calling the
' Map's own SaveMap.
Imports Mapping

Public Class MainForm

    ''' <summary>
    ''' Created in MainForm_Load and reused by every later save, so the GUID shown in txtGUID is the
    ''' one saved.
    ''' </summary>
    Private _map As Map

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        With OpenFile
            .CheckFileExists = True
            .Filter = "Jpeg (*.jpg)|*.jpg"
            .Title = "Open Image..."
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                picMain.BackgroundImage = New Bitmap(.FileName)
            End If
        End With
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _map = New Map()
        txtGUID.Text = _map.MapGUID.ToString()
    End Sub

    Private Sub SaveMap(ByVal path As String)
        With _map
            ' If no image was browsed, the background is Nothing and DirectCast passes Nothing on
            ' to the map.
            .MapImage = DirectCast(picMain.BackgroundImage, Bitmap)
            ' CLng rounds a fractional entry to a whole number, so "2.5" is stored as 2.
            .MetersPerPixel = CLng(txtMpP.Text)
            .SaveMap(path)
        End With
        MessageBox.Show("The map has been saved.", "Saved", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        With SaveFile
            .Filter = "Map Files (*.map)|*.map"
            If .ShowDialog() = DialogResult.OK Then
                SaveMap(.FileName)
            End If
        End With
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
