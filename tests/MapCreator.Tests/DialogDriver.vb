Imports System.Windows.Forms

''' <summary>
''' Answers the modal dialogs a handler opens, as a user would: a file dialog gets the file name typed in
''' and its accept button pressed; a message box is recorded (caption and text) and closed.
''' It runs on a Windows Forms timer of the test's thread, so it works inside the dialog's modal loop.
''' </summary>
Public Class DialogDriver
    Implements IDisposable

    Public ReadOnly Shown As New List(Of String)
    Private _fileName As String
    Private _tries As Integer
    Private ReadOnly _known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
    Private WithEvents _timer As New Timer With {.Interval = 100, .Enabled = True}

    ''' <summary>
    ''' The file to type into a file dialog. Mono's file dialog starts in the folder it remembers in
    ''' ~/.mono/mwf_config, which an earlier run may have left pointing at a folder that is gone: the
    ''' dialog is made to start where the file is.
    ''' </summary>
    Public Property FileName As String
        Get
            Return _fileName
        End Get
        Set(value As String)
            _fileName = value
            GetType(Form).Assembly.GetType("System.Windows.Forms.MWFConfig").GetMethod("SetValue", Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic) _
                .Invoke(Nothing, New Object() {"FileDialog", "LastFolder", IO.Path.GetDirectoryName(value)})
        End Set
    End Property

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(All(x)))
    End Function

    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) Not _known.Contains(x) AndAlso x.Modal).ToList()
            Dim name = All(f).OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
            If name IsNot Nothing AndAlso FileName IsNot Nothing Then
                _tries += 1
                If _tries > 20 Then
                    ' The dialog has refused the name for two seconds: cancel it, so the test fails.
                    Shown.Add(f.Text & ": did not take " & FileName)
                    f.CancelButton.PerformClick()
                Else
                    name.Text = FileName
                    ' Pressed after this tick, so that a message the dialog shows is answered by the next one.
                    f.BeginInvoke(New MethodInvoker(AddressOf f.AcceptButton.PerformClick))
                End If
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
