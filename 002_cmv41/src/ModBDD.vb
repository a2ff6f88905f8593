Option Strict Off
Option Explicit On


''' <summary>
''' Shared database state for the whole program. Connection, Adapter and Records are reused by every
''' function, so each function opens the connection, fills a named table, and must close and clear
''' before the next call.
''' </summary>
Module ModBDD
    Public Connection As New OleDbConnection()
    Public Adapter As OleDbDataAdapter
    Public Records As New DataSet
    Public sql As String

    Function bdd_liste_dossier() As Integer
        Dim nb_dossier, i As Integer

        ' Connexion a la base de données
        ' ConnectionString can only be set while the connection is closed, and Fill appends to
        ' Records, so each function first closes and clears what a call that failed part-way left.
        ' The data.mdb path is taken from the current working directory, not the program folder.
        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory & "\data.mdb"
        Connection.Open()

        ' Listage des dossiers
        sql = "SELECT * FROM dossier"
        Adapter = New OleDbDataAdapter(sql, Connection)
        ' Fill appends to the shared Records table. The row count is only right because every
        ' earlier caller ran Records.Clear.
        Adapter.Fill(Records, "dossier")
        nb_dossier = Records.Tables("dossier").Rows.Count

        ' Initialisation des variable avant remplissage du tableau
        i = 0

        ' Remplissage du tableau
        Do While i <> nb_dossier
            ' Liste_Dossier is not resized here, so it must already hold every row of dossier.
            Liste_Dossier(i, 0) = Records.Tables("dossier").Rows(i)(0)
            Liste_Dossier(i, 1) = Records.Tables("dossier").Rows(i)(1)
            Liste_Dossier(i, 2) = Records.Tables("dossier").Rows(i)(2)
            i = i + 1
        Loop

        ' Nettoyage de la mémoire
        Records.Dispose()
        Adapter.Dispose()
        ' Clear empties the rows, so the next Fill of the same table name starts from zero rows.
        Records.Clear()
        Connection.Close()
        ' The return value is the number of folders copied, which equals the row count.
        bdd_liste_dossier = i
    End Function

    ' ------------------------------------------------------
    ' Liste les comptes du dossier choisi
    ' Entrée : dossier (dossier choisi)
    ' ------------------------------------------------------
    Function bdd_liste_compte(ByVal dossier As Integer) As Integer
        Dim nb_ligne As Integer

        ' Connexion a la base de données
        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory & "\data.mdb"
        Connection.Open()

        ' Listage des comptes
        sql = "SELECT * FROM compte where id_dossier like '" & dossier & "'"
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "compte")
        nb_ligne = Records.Tables("compte").Rows.Count

        ' Initialisation des variable avant remplissage du tableau
        Nb_Compte = 0

        ' Remplissage du tableau
        Do While Nb_Compte <> nb_ligne
            Liste_Compte(Nb_Compte, 0) = Records.Tables("compte").Rows(Nb_Compte)(0)
            Liste_Compte(Nb_Compte, 1) = Records.Tables("compte").Rows(Nb_Compte)(1)
            Liste_Compte(Nb_Compte, 2) = Records.Tables("compte").Rows(Nb_Compte)(2)
            ' Nb_Compte is the shared count, so it still holds the number of accounts after the
            ' function returns.
            Nb_Compte = Nb_Compte + 1
        Loop

        ' Nettoyage de la mémoire
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        Connection.Close()
        Return Nb_Compte
    End Function

    ' ------------------------------------------------------
    ' Supprime le dossier selectionne dans la BDD
    ' ------------------------------------------------------
    Function bdd_supp_dossier() As Integer

        ' Connexion a la base de données
        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory & "\data.mdb"
        Connection.Open()

        ' Supp Dossier de la base de données : suppression de la table dossier
        sql = "SELECT * FROM dossier where id_dossier like " & ID_Dossier
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "dossier")
        ' The builder makes the DELETE from this SELECT * query. The table needs a primary key
        ' among the selected columns, and the builder must exist before Update.
        Dim cb As New OleDbCommandBuilder(Adapter)
        ' Precondition: ID_Dossier must match a row, otherwise Rows(0) throws before anything is
        ' deleted.
        Records.Tables("dossier").Rows(0).Delete()
        Adapter.Update(Records, "dossier")
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        cb.Dispose()

        ' Supp Compte de la base de données : suppression de la table compte
        sql = "SELECT * FROM compte where id_dossier like " & ID_Dossier
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "compte")
        Dim cb1 As OleDbCommandBuilder
        Dim i1 As Integer
        Dim ligne As Integer = Records.Tables("compte").Rows.Count
        i1 = 0
        cb1 = New OleDbCommandBuilder(Adapter)
        Do While i1 <> ligne
            ' Delete only marks the row, and the row stays in the collection, so index i1 stays
            ' valid through the loop. Update then sends one DELETE per marked row.
            Records.Tables("compte").Rows(i1).Delete()
            i1 = i1 + 1
        Loop
        Adapter.Update(Records, "compte")
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        cb1.Dispose()

        ' Supp Operation de la base de données : suppression de la table operations
        sql = "SELECT * FROM operations where id_dossier like " & ID_Dossier
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "operations")
        ligne = Records.Tables("operations").Rows.Count
        i1 = 0
        Dim cb2 As New OleDbCommandBuilder(Adapter)
        Do While i1 <> ligne
            Records.Tables("operations").Rows(i1).Delete()
            i1 = i1 + 1
        Loop
        Adapter.Update(Records, "operations")
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        cb2.Dispose()

        ' Nettoyage de la mémoire
        Connection.Close()
        ' The selection is reset before the list is reloaded, since the deleted folder no longer
        ' exists.
        ID_Dossier = 0

        Call Affiche_Dossier(bdd_liste_dossier)
    End Function

    ' ------------------------------------------------------
    ' Supprime le compte selectionne dans la BDD
    ' ------------------------------------------------------
    Function bdd_supp_compte() As Integer

        ' Connexion a la base de données
        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory & "\data.mdb"
        Connection.Open()

        ' Supp Compte de la base de données : suppression de la table compte
        sql = "SELECT * FROM compte where id_compte like " & ID_Compte
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "compte")
        Dim cb As New OleDbCommandBuilder(Adapter)
        ' Precondition: ID_Compte must match a row, otherwise Rows(0) throws.
        Records.Tables("compte").Rows(0).Delete()
        Adapter.Update(Records, "compte")
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        cb.Dispose()

        ' Supp Operation de la base de données : suppression de la table operations
        sql = "SELECT * FROM operations where id_compte like " & ID_Compte
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "operations")
        Dim cb1 As OleDbCommandBuilder
        Dim i1 As Integer
        Dim ligne As Integer = Records.Tables("operations").Rows.Count
        i1 = 0
        cb1 = New OleDbCommandBuilder(Adapter)
        Do While i1 <> ligne
            Records.Tables("operations").Rows(i1).Delete()
            i1 = i1 + 1
        Loop
        Adapter.Update(Records, "operations")
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        cb1.Dispose()

        ' Nettoyage de la mémoire
        Connection.Close()
        ID_Compte = 0

        ' ID_Dossier is kept, so the refreshed list shows the remaining accounts of the same
        ' folder.
        Call Affiche_Compte(bdd_liste_compte(ID_Dossier))
    End Function

    ' ------------------------------------------------------
    ' Supprime l'operation selectionnee dans la BDD
    ' ------------------------------------------------------
    Function bdd_supp_operation() As Integer
        ' Connexion a la base de données
        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory & "\data.mdb"
        Connection.Open()

        ' Supp Operation de la base de données : suppression de la table operations
        sql = "SELECT * FROM operations where id like " & ID_Operation
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "operations")
        Dim cb As New OleDbCommandBuilder(Adapter)
        Records.Tables("operations").Rows(0).Delete()
        Adapter.Update(Records, "operations")
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        cb.Dispose()

        ' Nettoyage de la mémoire
        Connection.Close()
        ID_Operation = 0

        ' ID_Compte is kept, so the grid is rebuilt for the same account.
        Call Bdd_Affiche_Operation(bdd_liste_operation(ID_Compte))
    End Function

    ' ------------------------------------------------------
    ' Supprime l'operation automatique selectionnee dans la BDD
    ' ------------------------------------------------------
    Function bdd_supp_operation_Auto() As Integer
        ' Connexion a la base de données
        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory & "\data.mdb"
        Connection.Open()

        ' Supp Operation de la base de données : suppression dans la table auto
        sql = "SELECT * FROM auto where id like " & ID_Operation
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "auto")
        Dim cb As New OleDbCommandBuilder(Adapter)
        Records.Tables("auto").Rows(0).Delete()
        Adapter.Update(Records, "auto")
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        cb.Dispose()

        ' Nettoyage de la mémoire
        Connection.Close()
        ID_Operation = 0
    End Function

    ' ------------------------------------------------------
    ' Supprime l'operation selectionnee de la table env dans la BDD
    ' ------------------------------------------------------
    Function bdd_supp_operation_Env() As Integer
        ' Connexion a la base de données
        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory & "\data.mdb"
        Connection.Open()

        ' Supp Operation de la base de données : suppression dans la table env
        sql = "SELECT * FROM env where id like " & ID_Operation
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "env")
        Dim cb As New OleDbCommandBuilder(Adapter)
        Records.Tables("env").Rows(0).Delete()
        Adapter.Update(Records, "env")
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        cb.Dispose()

        ' Nettoyage de la mémoire
        Connection.Close()
        ID_Operation = 0
    End Function

    ' ------------------------------------------------------
    ' Met a jour la base de données après un double click
    ' sur la case validée ou non d'une opération
    ' ------------------------------------------------------
    Function bdd_check_op(ByVal id_op As Integer, ByVal ligne As Integer) As Integer

        ' Connexion a la base de données
        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory & "\data.mdb"
        Connection.Open()

        ' Mise à jour de l'état de l'opération dans la table operations
        sql = "SELECT * FROM operations where id like " & id_op
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "operations")
        Dim cb As New OleDbCommandBuilder(Adapter)
        ' Toggle. A null etat becomes "*" (checked, green image) and "*" becomes null (unchecked,
        ' red image). Column index 11 must stay the etat column.
        If Records.Tables("operations").Rows(0).IsNull("etat") Then
            Records.Tables("operations").Rows(0)(11) = "*"
            ' ligne is the grid row index and must be within DataGridView1's rows.
            FrmMain.DataGridView1(1, ligne).Value = New Bitmap(System.IO.Path.Combine(System.IO.Directory.GetCurrentDirectory, "images", "vert.png"))
        Else
            Records.Tables("operations").Rows(0)(11) = DBNull.Value
            FrmMain.DataGridView1(1, ligne).Value = New Bitmap(System.IO.Path.Combine(System.IO.Directory.GetCurrentDirectory, "images", "red.png"))
        End If
        Adapter.Update(Records, "operations")

        ' Nettoyage de la mémoire
        Records.Dispose()
        Records.Clear()
        Adapter.Dispose()
        Connection.Close()

        ' Affichage de la nouvelle vision solde
        Call calcul_solde()

        ' Rafraichissement du tableau d'opération et sélection de la ligne de l'opération choisie.
        FrmMain.DataGridView1.RefreshEdit()
        ' The clicked row is selected again after the refresh.
        FrmMain.DataGridView1.Rows(ligne).Selected = True

    End Function

    ' ------------------------------------------------------
    ' Liste les operation du compte choisi
    ' Entrée : Compte (compte choisi)
    ' ------------------------------------------------------
    Function bdd_liste_operation(ByVal compte As Integer) As Integer
        Dim Nb_Operation, i As Integer

        ' Connexion a la base de données
        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory & "\data.mdb"
        Connection.Open()

        ' Listage des operations
        sql = "SELECT * FROM operations where id_compte like '" & compte & "' order by date1 DESC"
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "operations")
        Nb_Operation = Records.Tables("operations").Rows.Count

        ' Initialisation des variable avant remplissage du tableau
        i = 0
        ' ReDim gives Nb_Operation + 1 rows and columns 0 to 8, so the array is never empty even
        ' with zero operations.
        ReDim Liste_Operation(Nb_Operation, 8)

        ' Remplissage du tableau
        Do While i <> Nb_Operation
            ' Columns are read by position from SELECT *, so the table column order must stay: 0
            ' id, 3 date1, 4 rubrique, 5 libelle, 6 mode, 7 debit, 8 credit, 9 num_cheque, 11
            ' etat. Null fields become "".
            Liste_Operation(i, 0) = Records.Tables("operations").Rows(i)(0)
            If Records.Tables("operations").Rows(i).IsNull("etat") Then
                Liste_Operation(i, 1) = ""
            Else
                Liste_Operation(i, 1) = Records.Tables("operations").Rows(i)(11)
            End If
            If Records.Tables("operations").Rows(i).IsNull("date1") Then
                Liste_Operation(i, 2) = ""
            Else
                Liste_Operation(i, 2) = Records.Tables("operations").Rows(i)(3)
            End If
            If Records.Tables("operations").Rows(i).IsNull("rubrique") Then
                Liste_Operation(i, 3) = ""
            Else
                Liste_Operation(i, 3) = Records.Tables("operations").Rows(i)(4)
            End If
            If Records.Tables("operations").Rows(i).IsNull("libelle") Then
                Liste_Operation(i, 4) = ""
            Else
                Liste_Operation(i, 4) = Records.Tables("operations").Rows(i)(5)
            End If
            If Records.Tables("operations").Rows(i).IsNull("mode") Then
                Liste_Operation(i, 5) = ""
            Else
                Liste_Operation(i, 5) = Records.Tables("operations").Rows(i)(6)
            End If
            If Records.Tables("operations").Rows(i).IsNull("debit") Then
                Liste_Operation(i, 6) = ""
            Else
                Liste_Operation(i, 6) = Records.Tables("operations").Rows(i)(7)
            End If
            If Records.Tables("operations").Rows(i).IsNull("credit") Then
                Liste_Operation(i, 7) = ""
            Else
                Liste_Operation(i, 7) = Records.Tables("operations").Rows(i)(8)
            End If
            If Records.Tables("operations").Rows(i).IsNull("num_cheque") Then
                Liste_Operation(i, 8) = ""
            Else
                Liste_Operation(i, 8) = Records.Tables("operations").Rows(i)(9)
            End If
            i = i + 1
        Loop

        ' Nettoyage de la mémoire
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        Connection.Close()

        Return i
    End Function

    ' ------------------------------------------------------
    ' Met en forme les operations listées
    ' afin de les afficher dans un datagrid.
    ' ------------------------------------------------------
    Function Bdd_Affiche_Operation(ByVal ligne As Integer) As Integer
        Dim i1 As Integer

        ' The grid is cleared first, so grid row i1 is the same as array row i1.
        FrmMain.DataGridView1.Rows.Clear()

        ' Ajout des lignes au tableau
        Dim first As Integer = 0
        ' ligne is the number of operations. With 0 the loop does not run and the grid is shown
        ' empty.
        Dim last As Integer = ligne - 1

        For i1 = first To last
            Dim Newrow(8) As String
            Newrow(0) = Liste_Operation(i1, 0)
            Newrow(1) = Liste_Operation(i1, 1)
            Newrow(2) = Liste_Operation(i1, 2)
            Newrow(3) = Liste_Operation(i1, 3)
            Newrow(4) = Liste_Operation(i1, 4)
            Newrow(5) = Liste_Operation(i1, 5)
            Newrow(6) = Liste_Operation(i1, 6)
            Newrow(7) = Liste_Operation(i1, 7)
            Newrow(8) = Liste_Operation(i1, 8)
            FrmMain.DataGridView1.Rows.Add(Newrow)

            ' The "*" text in column 1 is replaced by the green or red image.
            If Liste_Operation(i1, 1) = "*" Then
                FrmMain.DataGridView1(1, i1).Value = New Bitmap(System.IO.Path.Combine(System.IO.Directory.GetCurrentDirectory, "images", "vert.png"))
            Else
                FrmMain.DataGridView1(1, i1).Value = New Bitmap(System.IO.Path.Combine(System.IO.Directory.GetCurrentDirectory, "images", "red.png"))
            End If
        Next i1
        FrmMain.DataGridView1.Visible = True
    End Function

    ' ------------------------------------------------------
    ' Accède à la base de données et met en forme les données.
    ' afin de les afficher dans les popup.
    ' ------------------------------------------------------
    Function bdd_affiche_auto() As Integer
        Dim da1 As OleDbDataAdapter
        Dim nom_compte As String
        Dim sql1, id_op, libelle, somme As String
        Dim ds1 As New DataSet
        Dim Nb_Auto As Integer
        Dim i As Integer

        FrmMain.DataGridView2.Width = 405
        FrmMain.DataGridView2.RowsDefaultCellStyle.BackColor = Color.White
        FrmMain.DataGridView2.AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
        FrmMain.DataGridView1.MultiSelect = False

        ' On attribue le nombre de colonne à chacun des tableaux
        FrmMain.DataGridView2.ColumnCount = 5
        FrmMain.DataGridView2.Columns(0).Visible = False
        FrmMain.DataGridView2.Columns(1).HeaderText = "Libellé"
        FrmMain.DataGridView2.Columns(2).HeaderText = "Compte"
        FrmMain.DataGridView2.Columns(3).HeaderText = "Date"
        FrmMain.DataGridView2.Columns(4).HeaderText = "Somme"
        FrmMain.DataGridView2.Columns(1).Width = 100
        FrmMain.DataGridView2.Columns(2).Width = 100
        FrmMain.DataGridView2.Columns(3).Width = 100
        FrmMain.DataGridView2.Columns(4).Width = 100

        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory & "\data.mdb"
        Connection.Open()

        ' recherche sur la table auto
        sql = "SELECT * FROM auto where id_dossier like " & ID_Dossier & " order by date1 DESC"
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "auto")

        FrmMain.DataGridView2.Rows.Clear()

        Nb_Auto = Records.Tables("auto").Rows.Count
        i = 0
        If Nb_Auto <> 0 Then
            Do While i <> Nb_Auto
                ' On recupere le nom du compte
                sql1 = "select * from compte where id_compte like '" & Records.Tables("auto").Rows(i)(1) & "'"
                da1 = New OleDbDataAdapter(sql1, Connection)
                da1.Fill(ds1, "compte")
                nom_compte = ds1.Tables("compte").Rows(0)(2)
                ds1.Dispose()
                da1.Dispose()
                ' ds1 is cleared on each pass, so Rows(0) is the current account and not the first
                ' one fetched.
                ds1.Clear()

                id_op = Records.Tables("auto").Rows(i)(0)

                libelle = Records.Tables("auto").Rows(i)(4)


                ' The amount shown is the debit, or the credit when the debit is null. For
                ' example, credit 50 gives "50 €".
                If Records.Tables("auto").Rows(i).IsNull("debit") Then
                    somme = Records.Tables("auto").Rows(i)(8) & " €"
                Else
                    somme = Records.Tables("auto").Rows(i)(7) & " €"
                End If

                Dim Newrow(4) As String
                Newrow(0) = id_op
                Newrow(1) = Records.Tables("auto").Rows(i)(2)
                Newrow(2) = nom_compte
                Newrow(3) = libelle
                Newrow(4) = somme
                FrmMain.DataGridView2.Rows.Add(Newrow)
                i = i + 1
            Loop
            ds1.Dispose()
            ds1.Clear()
        End If
        ' Nettoyage memoire
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        Connection.Close()

        ' The height fits the row count at 25 pixels per row plus 20. For example, 3 rows give 95
        ' pixels.
        FrmMain.DataGridView2.Height = ((i * 25) + 20)
        Return bdd_affiche_auto
    End Function

    ''' <summary>
    ''' Math.Round on a Decimal rounds halves to the even number. For example, 2.345 gives 234.5,
    ''' then 234, then 2.34, while 2.355 gives 2.36.
    ''' </summary>
    Public Function Arrondir(ByVal Valeur As Decimal) As Double
        Return Math.Round(Valeur * 100) / 100
    End Function
    ''' <summary>
    ''' Replaces only the first point. For example, "12.50" gives "12,50" and "1.2.3" gives "1,2.3".
    ''' A string without a point, including "", is returned unchanged.
    ''' </summary>
    Function Virgule(ByVal somme As String) As String
        Dim pt As Integer
        ' Gestion du changement de . for , 
        pt = InStr(somme, ".")
        If pt > 0 Then
            ' The Mid statement overwrites one character in place, so the length of the string
            ' does not change.
            Mid(somme, pt) = ","
        End If
        Return somme
    End Function
End Module
