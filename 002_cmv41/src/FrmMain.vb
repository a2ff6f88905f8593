''' <summary>
''' Main window: pick a folder and an account, see the operations with their state and the balances,
''' tick an operation with a double-click, delete what is selected, and open the print assistant.
''' </summary>
Public Class FrmMain
    Inherits Form

    Friend WithEvents Label1 As New Label With {.Name = "Label1", .Location = New Point(10, 10), .AutoSize = True}
    ''' <summary>
    ''' Row i of this list shows Liste_Dossier(i, 1), so a selected index maps straight back to the
    ''' folder id in Liste_Dossier(index, 0).
    ''' </summary>
    Friend WithEvents ListBoxDossier As New ListBox With {.Location = New Point(10, 30), .Size = New Size(180, 95)}
    Friend WithEvents Label2 As New Label With {.Name = "Label2", .Location = New Point(10, 135), .AutoSize = True}
    ''' <summary>
    ''' The rows mirror Liste_Compte (Affiche_Compte shows column 2), and the selection handler
    ''' reads the account id from column 0 at the same index.
    ''' </summary>
    Friend WithEvents ListBoxCompte As New ListBox With {.Location = New Point(10, 155), .Size = New Size(180, 95)}
    Friend WithEvents Label12 As New Label With {.Name = "Label12", .Location = New Point(10, 260), .AutoSize = True}
    Friend WithEvents ListBoxEnv As New ListBox With {.Location = New Point(10, 280), .Size = New Size(180, 70)}
    ''' <summary>
    ''' Column 0 of this grid holds the hidden operation id, and both the double-click and delete
    ''' handlers read it.
    ''' </summary>
    Friend WithEvents DataGridView1 As New DataGridView With {.Location = New Point(200, 30), .Size = New Size(640, 220),
        .AllowUserToAddRows = False, .ReadOnly = True, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .RowHeadersVisible = False}
    Friend WithEvents Label11 As New Label With {.Name = "Label11", .Location = New Point(200, 260), .AutoSize = True}
    ''' <summary>
    ''' ButtonSuppAuto_Click reads the first cell of the current row as the id to delete, so
    ''' whatever fills this grid must put that id in column 0.
    ''' </summary>
    Friend WithEvents DataGridView2 As New DataGridView With {.Location = New Point(200, 280), .Size = New Size(405, 70),
        .AllowUserToAddRows = False, .ReadOnly = True, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .RowHeadersVisible = False}
    Friend WithEvents Label3 As New Label With {.Name = "Label3", .Location = New Point(620, 260), .AutoSize = True}
    ''' <summary>
    ''' Labels 6, 7, 8, 22 and 23 have no Name and hold values that the account and folder deletion
    ''' handlers blank out.
    ''' </summary>
    Friend WithEvents Label6 As New Label With {.Location = New Point(760, 260), .AutoSize = True}
    Friend WithEvents Label4 As New Label With {.Name = "Label4", .Location = New Point(620, 280), .AutoSize = True}
    Friend WithEvents Label7 As New Label With {.Location = New Point(760, 280), .AutoSize = True}
    Friend WithEvents Label5 As New Label With {.Name = "Label5", .Location = New Point(620, 300), .AutoSize = True}
    Friend WithEvents Label8 As New Label With {.Location = New Point(760, 300), .AutoSize = True}
    Friend WithEvents Label9 As New Label With {.Name = "Label9", .Location = New Point(620, 320), .AutoSize = True}
    Friend WithEvents Label22 As New Label With {.Location = New Point(760, 320), .AutoSize = True}
    Friend WithEvents Label10 As New Label With {.Name = "Label10", .Location = New Point(620, 340), .AutoSize = True}
    Friend WithEvents Label23 As New Label With {.Location = New Point(760, 340), .AutoSize = True}
    Friend WithEvents ButtonSuppDossier As New Button With {.Name = "ButtonSuppDossier", .Location = New Point(10, 365), .Size = New Size(130, 25)}
    Friend WithEvents ButtonSuppCompte As New Button With {.Name = "ButtonSuppCompte", .Location = New Point(145, 365), .Size = New Size(130, 25)}
    Friend WithEvents ButtonSuppOperation As New Button With {.Name = "ButtonSuppOperation", .Location = New Point(280, 365), .Size = New Size(130, 25)}
    Friend WithEvents ButtonSuppAuto As New Button With {.Name = "ButtonSuppAuto", .Location = New Point(415, 365), .Size = New Size(130, 25)}
    Friend WithEvents ButtonSuppEnv As New Button With {.Name = "ButtonSuppEnv", .Location = New Point(550, 365), .Size = New Size(155, 25)}
    Friend WithEvents ButtonImprimer As New Button With {.Name = "ButtonImprimer", .Location = New Point(710, 365), .Size = New Size(130, 25)}

    Public Sub New()
        Name = "FrmMain"
        Text = "Compte Manager"
        ClientSize = New Size(850, 400)
        ' Column order is a contract: index 0 is the hidden id, index 1 is the state image, and
        ' indexes 2 to 8 are the text columns added in the loop.
        DataGridView1.Columns.Add("id", "id")
        DataGridView1.Columns(0).Visible = False
        DataGridView1.Columns.Add(New DataGridViewImageColumn With {.Name = "etat", .HeaderText = "", .Width = 24})
        For Each titre As String In {"Date", "Rubrique", "Libelle", "Mode", "Debit", "Credit", "N. cheque"}
            DataGridView1.Columns.Add(titre, titre)
        Next
        Controls.AddRange(New Control() {Label1, ListBoxDossier, Label2, ListBoxCompte, Label12, ListBoxEnv, DataGridView1, Label11, DataGridView2,
            Label3, Label6, Label4, Label7, Label5, Label8, Label9, Label22, Label10, Label23,
            ButtonSuppDossier, ButtonSuppCompte, ButtonSuppOperation, ButtonSuppAuto, ButtonSuppEnv, ButtonImprimer})
    End Sub

    ''' <summary>
    ''' Reads the language and translates the window, posts the due recurring operations and tops up
    ''' the due envelopes of every folder, then lists the folders.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' This runs before the next line, which reads langue to translate the window.
        Get_Langage()
        Affiche_Item(Get_Item(langue, Name), Me)
        ' The return value is the row count of Liste_Dossier, and column 0 of each row is a folder
        ' id.
        Dim nb_dossier As Integer = bdd_liste_dossier()
        ' Verif_Auto and Verif_Env take no arguments, so the loop points the shared ID_Dossier at
        ' each folder in turn before calling them. With no folders, nothing is checked.
        For i As Integer = 0 To nb_dossier - 1
            ID_Dossier = CInt(Liste_Dossier(i, 0))
            Verif_Auto()
            Verif_Env()
        Next
        ' Resetting to 0 means no folder counts as active until one is clicked, which makes
        ' ButtonSuppDossier_Click exit early.
        ID_Dossier = 0
        Affiche_Dossier(nb_dossier)
    End Sub

    Private Sub ListBoxDossier_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBoxDossier.SelectedIndexChanged
        ' Clearing or refilling the list can raise this event with index -1, which would make an
        ' invalid index into Liste_Dossier.
        If ListBoxDossier.SelectedIndex < 0 Then Exit Sub
        ID_Dossier = CInt(Liste_Dossier(ListBoxDossier.SelectedIndex, 0))
        ' The account list is about to be rebuilt, so the old account id is dropped. With 0, the
        ' print and delete-account buttons do nothing.
        ID_Compte = 0
        DataGridView1.Rows.Clear()
        ' bdd_liste_compte returns the number of accounts, and Affiche_Compte uses it to know how
        ' many rows of Liste_Compte to show.
        Affiche_Compte(bdd_liste_compte(ID_Dossier))
        calcul_cumul()
        bdd_affiche_auto()
        Affiche_Env()
    End Sub

    Private Sub ListBoxCompte_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBoxCompte.SelectedIndexChanged
        If ListBoxCompte.SelectedIndex < 0 Then Exit Sub
        ' Column 0 of Liste_Compte at the selected index is the account id, which becomes the
        ' shared ID_Compte used by the delete and print buttons.
        ID_Compte = CInt(Liste_Compte(ListBoxCompte.SelectedIndex, 0))
        Bdd_Affiche_Operation(bdd_liste_operation(ID_Compte))
        calcul_solde()
    End Sub

    ''' <summary>Lists the envelopes of the active folder (id and name) in ListBoxEnv.</summary>
    Private Sub Affiche_Env()
        Dim ds As New DataSet
        ' The database path is built from the process's current directory, not the executable's
        ' folder, so a changed working directory points at another data.mdb.
        Using cn As New OleDbConnection("PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory & "\data.mdb")
            Dim da As New OleDbDataAdapter("SELECT id, nom FROM env WHERE id_dossier = @dossier", cn)
            ' OleDb binds parameters by position, not by name, so "@dossier" is only a label and
            ' the order of AddWithValue calls must follow the "?" marks in the SQL.
            da.SelectCommand.Parameters.AddWithValue("@dossier", ID_Dossier)
            da.Fill(ds, "env")
        End Using
        ListBoxEnv.DisplayMember = "nom"
        ' ValueMember makes SelectedValue return the envelope id, which ButtonSuppEnv_Click
        ' converts with CInt.
        ListBoxEnv.ValueMember = "id"
        ListBoxEnv.DataSource = ds.Tables("env")
    End Sub

    Private Sub DataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        ' A double-click on the column header arrives with RowIndex -1.
        If e.RowIndex < 0 Then Exit Sub
        ' The hidden id from column 0 is passed together with the row index, and the running
        ' totals are then recalculated.
        bdd_check_op(CInt(DataGridView1(0, e.RowIndex).Value), e.RowIndex)
        calcul_cumul()
    End Sub

    Private Sub ButtonSuppOperation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSuppOperation.Click
        ' CurrentRow is Nothing when the grid has no rows.
        If DataGridView1.CurrentRow Is Nothing Then Exit Sub
        ' bdd_supp_operation takes no argument, so the id to delete is handed over through the
        ' shared ID_Operation.
        ID_Operation = CInt(DataGridView1.CurrentRow.Cells(0).Value)
        bdd_supp_operation()
        calcul_solde()
        calcul_cumul()
    End Sub

    Private Sub ButtonSuppAuto_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSuppAuto.Click
        If DataGridView2.CurrentRow Is Nothing Then Exit Sub
        ' The same shared ID_Operation field carries the id of the recurring operation here.
        ID_Operation = CInt(DataGridView2.CurrentRow.Cells(0).Value)
        bdd_supp_operation_Auto()
        bdd_affiche_auto()
    End Sub

    Private Sub ButtonSuppEnv_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSuppEnv.Click
        ' SelectedValue is Nothing when the list is unbound, for example after a folder delete
        ' sets DataSource to Nothing, or when nothing is selected.
        If ListBoxEnv.SelectedValue Is Nothing Then Exit Sub
        ' ID_Operation is reused once more, this time to carry an envelope id.
        ID_Operation = CInt(ListBoxEnv.SelectedValue)
        bdd_supp_operation_Env()
        Affiche_Env()
        ' Balances are only recalculated when an account is selected.
        If ID_Compte <> 0 Then calcul_solde()
    End Sub

    Private Sub ButtonSuppCompte_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSuppCompte.Click
        ' 0 means no account is selected.
        If ID_Compte = 0 Then Exit Sub
        bdd_supp_compte()
        DataGridView1.Rows.Clear()
        calcul_cumul()
        ' The account's recurring operations and envelopes went with it.
        bdd_affiche_auto()
        Affiche_Env()
        ' Only the first three value labels are cleared here; the folder delete also blanks
        ' Label22 and Label23.
        Label6.Text = ""
        Label7.Text = ""
        Label8.Text = ""
    End Sub

    Private Sub ButtonSuppDossier_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSuppDossier.Click
        ' 0 means no folder is selected, for example right after loading.
        If ID_Dossier = 0 Then Exit Sub
        bdd_supp_dossier()
        ListBoxCompte.Items.Clear()
        DataGridView1.Rows.Clear()
        DataGridView2.Rows.Clear()
        ' Unbinding empties the list. Calling Items.Clear on a bound ListBox throws instead.
        ListBoxEnv.DataSource = Nothing
        For Each solde As Label In {Label6, Label7, Label8, Label22, Label23}
            solde.Text = ""
        Next
    End Sub

    Private Sub ButtonImprimer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonImprimer.Click
        ' The print assistant is only opened when an account is selected.
        If ID_Compte = 0 Then Exit Sub
        ' This uses the Visual Basic default instance, so clicking again while it is open shows
        ' the same window instead of a new one.
        FrmImpressionAssistant01.Show()
    End Sub
End Class
