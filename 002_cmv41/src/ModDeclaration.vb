Module ModDeclaration

    Public langue As String

    Public ID_Dossier As Integer ' stockage ID du dossier actif
    Public ID_Compte As Integer ' stockage ID du compte actif
    Public ID_Operation As Integer ' stockage ID de l'opération active
    Public Nb_Compte As Integer
    Public Liste_Dossier(10, 3) As String
    Public Liste_Compte(20, 3) As String
    Public Liste_Operation(1, 8) As String
    Public Type_Action As Integer ' Stockage du mode, du compte à débiter ou du compte à créditer
    ''' <summary>
    ''' Filled by Verif_Env with column 3 of each envelope updated, indexes 0 to 20.
    ''' </summary>
    Public Tab_Env(20) As String

End Module
