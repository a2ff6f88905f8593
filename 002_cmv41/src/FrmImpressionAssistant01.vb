''' <summary>
''' Print assistant: the way to the RIB sheet of the active account. BankDetailsForm closes it.
''' </summary>
Public Class FrmImpressionAssistant01
    Inherits Form

    Friend WithEvents Label1 As New Label With {.Name = "Label1", .Location = New Point(10, 10), .AutoSize = True}
    Friend WithEvents ButtonRib As New Button With {.Name = "ButtonRib", .Location = New Point(10, 40), .Size = New Size(200, 25)}

    Public Sub New()
        Name = "FrmImpressionAssistant01"
        Text = "Compte Manager"
        ClientSize = New Size(230, 80)
        Controls.AddRange(New Control() {Label1, ButtonRib})
    End Sub

    ''' <summary>
    ''' Get_Item is given the current language and this form's Name, and Affiche_Item gets the
    ''' result together with the form itself, so the Name set in the constructor decides what is
    ''' looked up.
    ''' </summary>
    Private Sub FrmImpressionAssistant01_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Affiche_Item(Get_Item(langue, Name), Me)
    End Sub

    ''' <summary>
    ''' Each click creates a fresh, modeless BankDetailsForm, so clicking twice opens two windows.
    ''' </summary>
    Private Sub ButtonRib_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonRib.Click
        Dim rib As New BankDetailsForm
        rib.Show()
    End Sub
End Class
