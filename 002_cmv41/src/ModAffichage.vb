''' <summary>
''' Shows the lists that ModBDD fills: the folders of Liste_Dossier and the accounts of Liste_Compte.
''' </summary>
Module ModAffichage

    Function Affiche_Dossier(ByVal n As Integer) As Integer
        FrmMain.ListBoxDossier.Items.Clear()
        For i As Integer = 0 To n - 1
            FrmMain.ListBoxDossier.Items.Add(Liste_Dossier(i, 1))
        Next
        Return n
    End Function

    Function Affiche_Compte(ByVal n As Integer) As Integer
        FrmMain.ListBoxCompte.Items.Clear()
        For i As Integer = 0 To n - 1
            FrmMain.ListBoxCompte.Items.Add(Liste_Compte(i, 2))
        Next
        Return n
    End Function
End Module
