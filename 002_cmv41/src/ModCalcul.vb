''' <summary>
''' Recomputes balances from the Access file data.mdb and applies recurring entries. Each function
''' closes the shared Connection, clears the shared Records dataset, points the connection at
''' data.mdb in the current directory and reopens it, so they do not depend on each other's call
''' order; each closes the connection again before returning. calcul_cumul and calcul_solde total
''' the operations table for the active ID_Dossier (and ID_Compte) and write the results into
''' FrmMain labels. Verif_Auto inserts operations from due rules in auto, and Verif_Env raises
''' amounts in env; both feed the totals the balance functions later read.
''' </summary>
Module ModCalcul

    ''' <summary>
    ''' Totals every operation of the active dossier across all accounts and shows two figures:
    ''' Label22 gets the sum of rows whose etat is set, and Label23 gets the sum of all rows.
    ''' Callers get 0, since isolde is never assigned.
    ''' </summary>
    Public Function calcul_cumul() As Integer ' Calcul des encaissements, décaissements et solde à HT

        Dim i As Integer
        Dim isolde As Integer
        Dim solde As Decimal
        Dim solde_ht As Decimal

        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory() & "\data.mdb"
        Connection.Open()
        sql = "SELECT * FROM operations where id_dossier like " & ID_Dossier & " order by date1 DESC"

        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "operations")

        solde = 0
        solde_ht = 0

        For i = 0 To Records.Tables("operations").Rows.Count - 1

            ' A row with a null etat counts only toward solde_ht; a row with etat set counts
            ' toward both. Example: a credit of 100 with etat set and a debit of 30 with etat null
            ' give solde = 100 and solde_ht = 70.
            If Records.Tables("operations").Rows(i).IsNull("etat") Then

                ' A null credit means the row is a debit, so column 7 is subtracted; otherwise
                ' column 8 is added. Verif_Auto fills only one of the two, which matches this
                ' test.
                If Records.Tables("operations").Rows(i).IsNull("credit") Then
                    solde_ht = solde_ht - Records.Tables("operations").Rows(i).Item(7)
                Else
                    solde_ht = solde_ht + Records.Tables("operations").Rows(i).Item(8)
                End If

            Else

                If Records.Tables("operations").Rows(i).IsNull("credit") Then
                    solde_ht = solde_ht - Records.Tables("operations").Rows(i).Item(7)
                    solde = solde - Records.Tables("operations").Rows(i).Item(7)
                Else
                    solde_ht = solde_ht + Records.Tables("operations").Rows(i).Item(8)
                    solde = solde + Records.Tables("operations").Rows(i).Item(8)
                End If

            End If

        Next

        Records.Dispose()
        Records.Clear()
        Adapter.Dispose()
        Connection.Close()
        FrmMain.Label22.Text = solde & " €"
        FrmMain.Label23.Text = solde_ht & " €"

        Return isolde

    End Function

    ''' <summary>
    ''' Computes the same two totals as calcul_cumul, but only for the active account, then
    ''' subtracts the env amounts for that account from the all-rows total. It writes the three
    ''' figures, passed through Arrondir, into Label6, Label7 and Label8.
    ''' </summary>
    Public Function calcul_solde() As Integer ' Calcul du solde

        Dim i As Integer
        Dim isolde As Integer
        Dim solde As Decimal
        Dim solde_ht As Decimal
        Dim solde_env As Decimal

        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory() & "\data.mdb"
        Connection.Open()

        sql = "SELECT * FROM operations where id_dossier like " & ID_Dossier & " AND id_compte like " & ID_Compte & " order by date1 DESC"
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "operations")

        solde = 0
        solde_ht = 0
        solde_env = 0

        For i = 0 To Records.Tables("operations").Rows.Count - 1

            If Records.Tables("operations").Rows(i).IsNull("etat") Then

                If Records.Tables("operations").Rows(i).IsNull("credit") Then
                    solde_ht = solde_ht - Records.Tables("operations").Rows(i).Item(7)
                Else
                    solde_ht = solde_ht + Records.Tables("operations").Rows(i).Item(8)
                End If

            Else

                If Records.Tables("operations").Rows(i).IsNull("credit") Then
                    solde_ht = solde_ht - Records.Tables("operations").Rows(i).Item(7)
                    solde = solde - Records.Tables("operations").Rows(i).Item(7)
                Else
                    solde_ht = solde_ht + Records.Tables("operations").Rows(i).Item(8)
                    solde = solde + Records.Tables("operations").Rows(i).Item(8)
                End If

            End If

        Next

        ' Records is cleared so that the env query fills a fresh table. The connection stays open
        ' for the second query.
        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()

        ' Calcul du solde des enveloppes 
        sql = "SELECT * FROM env where id_dossier like " & ID_Dossier & " AND id_compte like " & ID_Compte
        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "env")

        ' Column 5 of each envelope is deducted from solde_ht only, so money set aside in
        ' envelopes lowers the total that includes unset-etat rows, not solde.
        For i = 0 To Records.Tables("env").Rows.Count - 1
            solde_ht = solde_ht - Records.Tables("env").Rows(i).Item(5)
        Next


        Records.Dispose()
        Records.Clear()
        Adapter.Dispose()
        Connection.Close()

        ' Example: solde 100, solde_ht 70 before envelopes and 20 in envelopes gives solde_ht 50
        ' and solde_env = 50 - 100 = -50.
        solde_env = solde_ht - solde

        FrmMain.Label6.Text = Arrondir(solde) & " €"
        FrmMain.Label7.Text = Arrondir(solde_ht) & " €"
        FrmMain.Label8.Text = Arrondir(solde_env) & " €"

        Return isolde

    End Function

    ''' <summary>
    ''' Scans the auto rules of the active dossier. For each rule whose date in column 4 is today or
    ''' earlier, it inserts one matching operation and moves that date forward by one period.
    ''' </summary>
    Public Function Verif_Auto() As Integer ' vérification des opérations au sein du gestionnaire automatique

        Dim i As Integer
        Dim nbr As Integer
        Dim dernierjour As Date
        Dim cmdsix As OleDbCommandBuilder
        Dim drEtendu As DataRow
        Dim dataset As New DataSet()
        Dim myAdapter As OleDbDataAdapter

        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory() & "\data.mdb"
        Connection.Open()

        sql = "SELECT * FROM auto where id_dossier like '" & ID_Dossier & "'"
        ' This query serves only to give the adapter the operations schema and a target for its
        ' generated insert command. New rows are added to this table and sent to the database.
        Dim sql_operations As String = "SELECT * FROM operations where id_dossier like '998'"

        Adapter = New OleDbDataAdapter(sql, Connection)
        myAdapter = New OleDbDataAdapter(sql_operations, Connection)

        Adapter.Fill(Records, "auto")
        myAdapter.Fill(dataset, "operations")

        nbr = Records.Tables("auto").Rows.Count

        For i = 0 To nbr - 1

            dernierjour = Now

            ' Each due rule produces one occurrence per call. A monthly rule three months behind
            ' needs three calls to catch up, since the date moves by only one period each time.
            If dernierjour >= Records.Tables("auto").Rows(i).Item(4) Then

                Dim cb As New OleDbCommandBuilder(myAdapter)

                drEtendu = dataset.Tables("operations").NewRow()

                ' A null etat makes the new operation count only toward solde_ht in the balance
                ' functions until etat is set.
                drEtendu.Item("etat") = DBNull.Value

                drEtendu.Item("id_compte") = Records.Tables("auto").Rows(i).Item(1)
                drEtendu.Item("id_dossier") = Records.Tables("auto").Rows(i).Item(6)
                drEtendu.Item("date1") = Records.Tables("auto").Rows(i).Item(4)
                drEtendu.Item("rubrique") = Records.Tables("auto").Rows(i).Item(3)
                drEtendu.Item("libelle") = Records.Tables("auto").Rows(i).Item(2)
                drEtendu.Item("mode") = "Op. Automatique"
                If Records.Tables("auto").Rows(i).IsNull("credit") Then
                    drEtendu.Item("debit") = Records.Tables("auto").Rows(i).Item(7)
                Else
                    drEtendu.Item("credit") = Records.Tables("auto").Rows(i).Item(8)
                End If
                drEtendu.Item("num_cheque") = ""
                drEtendu.Item("type_carte") = ""

                dataset.Tables("operations").Rows.Add(drEtendu)
                ' Update sends only rows in the Added state and then marks them unchanged, so rows
                ' added in earlier passes are not inserted again.
                myAdapter.Update(dataset, "operations")

                ' The period text must match exactly. If it matches none of these values,
                ' dernierjour keeps the value Now, and the rule's next date becomes the current
                ' moment.
                If Records.Tables("auto").Rows(i).Item(5) = "Journalier" Then
                    dernierjour = DateAdd("d", 1, Records.Tables("auto").Rows(i).Item(4))
                End If

                If Records.Tables("auto").Rows(i).Item(5) = "Hebdomadaire" Then
                    dernierjour = DateAdd("ww", 1, Records.Tables("auto").Rows(i).Item(4))
                End If

                If Records.Tables("auto").Rows(i).Item(5) = "Mensuel" Then
                    ' DateAdd with "m" clamps to the month's last day: 31 January plus one month
                    ' gives 28 or 29 February, and later steps continue from that earlier day.
                    dernierjour = DateAdd("m", 1, Records.Tables("auto").Rows(i).Item(4))
                End If

                If Records.Tables("auto").Rows(i).Item(5) = "Bi-Mensuel" Then
                    dernierjour = DateAdd("m", 2, Records.Tables("auto").Rows(i).Item(4))
                End If

                If Records.Tables("auto").Rows(i).Item(5) = "Annuel" Then
                    dernierjour = DateAdd("yyyy", 1, Records.Tables("auto").Rows(i).Item(4))
                End If

                If Records.Tables("auto").Rows(i).Item(5) = "Trimestriel" Then
                    dernierjour = DateAdd("m", 3, Records.Tables("auto").Rows(i).Item(4))
                End If

                cmdsix = New OleDbCommandBuilder(Adapter)

                ' The rule's next due date is written back at once through the command builder on
                ' Adapter, so a second call the same day does not insert the same operation again.
                Records.Tables("auto").Rows(i).Item(4) = dernierjour
                Adapter.Update(Records, "auto")

            End If

        Next

        Records.Clear()
        dataset.Clear()
        Records.Dispose()
        Adapter.Dispose()
        dataset.Dispose()
        myAdapter.Dispose()
        Connection.Close()

        Return 0

    End Function

    ''' <summary>
    ''' For each envelope in the active dossier whose date in column 6 is due, adds column 4 to the
    ''' balance in column 5, stores the label from column 3 in Tab_Env and moves the date forward
    ''' one period. A message is shown when at least one envelope changed.
    ''' </summary>
    Public Function Verif_Env() As Integer ' vérification des opérations au sein des enveloppes

        Dim i, j As Integer
        Dim nbr As Integer
        Dim dernierjour As Date
        Dim dernierjour2 As String
        Dim cmdsix As OleDbCommandBuilder
        Dim somme As Decimal

        Connection.Close()
        Records.Clear()
        Connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory() & "\data.mdb"
        Connection.Open()

        sql = "SELECT * FROM env where id_dossier like '" & ID_Dossier & "'"

        Adapter = New OleDbDataAdapter(sql, Connection)
        Adapter.Fill(Records, "env")

        nbr = Records.Tables("env").Rows.Count

        For i = 0 To nbr - 1

            dernierjour = Now

            If dernierjour >= Records.Tables("env").Rows(i).Item(6) Then

                ' Example: balance 50 and periodic amount 20 give somme = 70, written to column 5
                ' below.
                somme = Arrondir(Records.Tables("env").Rows(i).Item(5)) + CDec(Records.Tables("env").Rows(i).Item(4))
                Tab_Env(j) = Records.Tables("env").Rows(i).Item(3)
                j = j + 1

                ' The period strings other than the first one are compared with trailing spaces,
                ' so the stored text must carry that padding to match. An unmatched period leaves
                ' dernierjour at Now.
                If Records.Tables("env").Rows(i).Item(7) = "Journalier" Then
                    dernierjour = DateAdd("d", 1, Records.Tables("env").Rows(i).Item(6))
                End If

                If Records.Tables("env").Rows(i).Item(7) = "Journalier     " Then
                    dernierjour = DateAdd("d", 1, Records.Tables("env").Rows(i).Item(6))
                End If

                If Records.Tables("env").Rows(i).Item(7) = "Hebdomadaire   " Then
                    dernierjour = DateAdd("ww", 1, Records.Tables("env").Rows(i).Item(6))
                End If

                If Records.Tables("env").Rows(i).Item(7) = "Mensuel        " Then
                    dernierjour = DateAdd("m", 1, Records.Tables("env").Rows(i).Item(6))
                End If

                If Records.Tables("env").Rows(i).Item(7) = "Bi-Mensuel     " Then
                    dernierjour = DateAdd("m", 2, Records.Tables("env").Rows(i).Item(6))
                End If

                If Records.Tables("env").Rows(i).Item(7) = "Annuel         " Then
                    dernierjour = DateAdd("yyyy", 1, Records.Tables("env").Rows(i).Item(6))
                End If

                If Records.Tables("env").Rows(i).Item(7) = "Trimestriel    " Then
                    dernierjour = DateAdd("m", 3, Records.Tables("env").Rows(i).Item(6))
                End If

                ' The new date is stored as short-date text in the current culture's format, not
                ' as a Date value.
                dernierjour2 = FormatDateTime(dernierjour, DateFormat.ShortDate)

                cmdsix = New OleDbCommandBuilder(Adapter)

                Records.Tables("env").Rows(i).Item(6) = dernierjour2
                Records.Tables("env").Rows(i).Item(5) = somme
                Adapter.Update(Records, "env")

            End If

        Next

        Records.Dispose()
        Adapter.Dispose()
        Records.Clear()
        Connection.Close()
        ' j counts the envelopes updated in this call and starts at 0. The Tab_Env entries 0 to j
        ' - 1 hold their labels.
        If j <> 0 Then
            MsgBox("Vos enveloppes ont été mises à jour.", MsgBoxStyle.Information, "Compte Manager")
        End If
        Return 0

    End Function


End Module
