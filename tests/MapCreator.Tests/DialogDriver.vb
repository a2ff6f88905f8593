Imports System.Windows.Forms

''' <summary>
''' Answers the modal dialogs a handler opens, as a user would: a file dialog gets the file name typed in
''' and its accept button pressed; a message box is recorded (caption and text) and closed.
''' It runs on a Windows Forms timer of the test's thread, so it works inside the dialog's modal loop.
''' </summary>
Public Class DialogDriver
    Implements IDisposable

    Public ReadOnly Shown As New List(Of String)
    Public FileName As String
    Private ReadOnly _known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
    Private WithEvents _timer As New Timer With {.Interval = 100, .Enabled = True}

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(All(x)))
    End Function

    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) Not _known.Contains(x) AndAlso x.Modal).ToList()
            Dim name = All(f).OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
            If name IsNot Nothing AndAlso FileName IsNot Nothing Then
                name.Text = FileName
                f.AcceptButton.PerformClick()
            Else
                Dim texts = From fi In f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                            Where fi.FieldType Is GetType(String) Select CStr(fi.GetValue(f))
                Shown.Add(f.Text & ": " & String.Join(" ", texts))
                f.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
