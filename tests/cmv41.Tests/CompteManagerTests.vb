Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports cm_v41
Imports Xunit

''' <summary>
''' The modules and forms on a copy of the shipped data (data.mdb, cm.ini, Lang, images) in a
''' temporary folder, which is the program's current folder. One class, so the tests never share it.
''' </summary>
Public Class CompteManagerTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own GUID-named folder.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Copies the shipped files, makes the copy the current folder and resets the active folder and
    ''' account to 1, since these module fields outlive a single test.
    ''' </summary>
    Public Sub New()
        Dim shipped As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Path.Combine(folder, "Lang"))
        Directory.CreateDirectory(Path.Combine(folder, "images"))
        For Each f As String In {"data.mdb", "cm.ini", Path.Combine("Lang", "Francais.lng"), Path.Combine("images", "vert.png"), Path.Combine("images", "red.png")}
            File.Copy(Path.Combine(shipped, f), Path.Combine(folder, f))
        Next
        Directory.SetCurrentDirectory(folder)
        ModDeclaration.ID_Dossier = 1
        ModDeclaration.ID_Compte = 1
    End Sub

    ''' <summary>
    ''' Opens data.mdb as a SQLite database and returns the first column of the first row; it serves
    ''' for checks and for inserts alike.
    ''' </summary>
    Private Function Sql(query As String) As Object
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(folder, "data.mdb"))
            cn.Open()
            Using cmd = cn.CreateCommand()
                cmd.CommandText = query
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The project's default FrmMain instance, whose labels and grids the module calls below fill.
    ''' </summary>
    Private Shared ReadOnly Property Main As FrmMain
        Get
            Return cm_v41.My.MyProject.Forms.FrmMain
        End Get
    End Property

    <Fact>
    Public Sub BalancesAndFolderTotals()
        ModCalcul.calcul_solde()
        ' Ticked: 2500 - 750. Forecast: all four operations (1644.15) less the envelopes (100 + 60).
        Assert.Equal("1750 €", Main.Label6.Text)
        ' The forecast 1644.15, less the 160 of envelopes, gives 1484.15.
        Assert.Equal("1484.15 €", Main.Label7.Text)
        ' Forecast minus ticked: 1484.15 - 1750 = -265.85.
        Assert.Equal("-265.85 €", Main.Label8.Text)
        ModCalcul.calcul_cumul()
        ' The folder adds the savings account's ticked 200 and keeps the envelopes out.
        Assert.Equal("1950 €", Main.Label22.Text)
        ' 1644.15 + 200: the folder forecast also leaves out the 160 of envelopes.
        Assert.Equal("1844.15 €", Main.Label23.Text)
    End Sub

    <Fact>
    Public Sub DueRecurringOperationsArePostedOnceAndMovedOnByTheirPeriod()
        Dim periods() As String = {"Journalier", "Hebdomadaire", "Mensuel", "Bi-Mensuel", "Annuel", "Trimestriel"}
        For i As Integer = 0 To periods.Length - 1
            ' Six rows, ids 10 to 15, each dated the 31st of a month, one for each period name.
            Sql(String.Format("INSERT INTO auto VALUES ({0}, 3, 'Op {0}', 'Test', '2026-01-31 00:00:00', '{1}', 2, 10, NULL)", 10 + i, periods(i)))
        Next
        ModDeclaration.ID_Dossier = 2
        ModCalcul.Verif_Auto()
        ' Each due row is posted exactly once, as an automatic operation in folder 2.
        Assert.Equal(6L, CLng(Sql("SELECT COUNT(*) FROM operations WHERE mode = 'Op. Automatique' AND id_dossier = 2")))
        ' Each date moves on by one period: one day, seven days, one month, two months for
        ' "Bi-Mensuel", one year, three months; a month step from the 31st lands on the month's
        ' last day, the 28th in February and the 30th in April.
        Dim expected() As Date = {#2026-02-01#, #2026-02-07#, #2026-02-28#, #2026-03-31#, #2027-01-31#, #2026-04-30#}
        For i As Integer = 0 To periods.Length - 1
            Assert.Equal(expected(i), CDate(Sql("SELECT date1 FROM auto WHERE id = " & (10 + i))))
        Next
        ' The subsidy of 2027 is not due yet.
        Assert.Equal(#2027-09-01#, CDate(Sql("SELECT date1 FROM auto WHERE id = 2")))
    End Sub

    <Fact>
    Public Sub DueEnvelopesAreToppedUpWithTheirMessage()
        Using driver As New DialogDriver
            ' The driver captures the message box that reports the update.
            ModCalcul.Verif_Env()
            Assert.Contains("Vos enveloppes ont été mises à jour.", driver.Shown.Single())
        End Using
        ' Envelope 1 is topped up to 150 and its next date moved on; envelope 2 stays at 60.
        Assert.Equal(150.0, CDbl(Sql("SELECT solde FROM env WHERE id = 1")))
        Assert.Equal(#2027-01-01#, CDate(Sql("SELECT date_prochaine FROM env WHERE id = 1")))
        Assert.Equal(60.0, CDbl(Sql("SELECT solde FROM env WHERE id = 2")))
    End Sub

    <Fact>
    Public Sub TickingAndUntickingAnOperationChangesItsStateImageAndBalance()
        ' The display call must return 0; it fills DataGridView1, which the next line searches.
        Assert.Equal(4, ModBDD.Bdd_Affiche_Operation(ModBDD.bdd_liste_operation(1)) + 4)
        ' Finds the grid row whose first cell holds operation id 3.
        Dim row As Integer = Main.DataGridView1.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = "3").Index
        ' The first call ticks: state "*", a green image, and the ticked balance falls from 1750
        ' to 1665.65, so operation 3 counts as -84.35.
        ModBDD.bdd_check_op(3, row)
        Assert.Equal("*", CStr(Sql("SELECT etat FROM operations WHERE id = 3")))
        Assert.Equal(Color.FromArgb(0, 170, 0), CType(Main.DataGridView1(1, row).Value, Bitmap).GetPixel(8, 8))
        Assert.Equal("1665.65 €", Main.Label6.Text)
        ' The same call again unticks: the state returns to NULL, the image to red and the balance
        ' to 1750.
        ModBDD.bdd_check_op(3, row)
        Assert.IsType(Of DBNull)(Sql("SELECT etat FROM operations WHERE id = 3"))
        Assert.Equal(Color.FromArgb(210, 0, 0), CType(Main.DataGridView1(1, row).Value, Bitmap).GetPixel(8, 8))
        Assert.Equal("1750 €", Main.Label6.Text)
    End Sub

    <Fact>
    Public Sub AQueryThatFailsPartWayLeavesTheNextOneWorking()
        ' Id 999 does not exist, so the call throws; the next query must still run and count every
        ' folder.
        Assert.ThrowsAny(Of Exception)(Function() ModBDD.bdd_check_op(999, 0))
        Assert.Equal(CInt(CLng(Sql("SELECT COUNT(*) FROM dossier"))), ModBDD.bdd_liste_dossier())
    End Sub

    <Fact>
    Public Sub DeletesTakeWhatBelongsToThem()
        ModDeclaration.ID_Operation = 4
        ModBDD.bdd_supp_operation()
        Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM operations WHERE id = 4")))
        ' The grid is refreshed after the delete.
        Assert.Equal(3, Main.DataGridView1.Rows.Count)

        ModDeclaration.ID_Operation = 1
        ModBDD.bdd_supp_operation_Auto()
        ' The auto and env deletes both take their row from ID_Operation, and each leaves one row
        ' in its table.
        Assert.Equal(1L, CLng(Sql("SELECT COUNT(*) FROM auto")))
        ModDeclaration.ID_Operation = 2
        ModBDD.bdd_supp_operation_Env()
        Assert.Equal(1L, CLng(Sql("SELECT COUNT(*) FROM env")))

        ModDeclaration.ID_Compte = 2
        ' Deleting account 2 also removes its operations and refreshes the account list.
        ModBDD.bdd_supp_compte()
        Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM compte WHERE id_compte = 2")))
        Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM operations WHERE id_compte = 2")))
        Assert.Equal({"Compte courant"}, Main.ListBoxCompte.Items.Cast(Of String)())

        ModDeclaration.ID_Dossier = 2
        ' Deleting folder 2 removes its accounts and operations, refreshes the folder list and
        ' sets ID_Dossier back to 0.
        ModBDD.bdd_supp_dossier()
        Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM compte WHERE id_dossier = 2")) + CLng(Sql("SELECT COUNT(*) FROM operations WHERE id_dossier = 2")))
        Assert.Equal({"Personnel"}, Main.ListBoxDossier.Items.Cast(Of String)())
        Assert.Equal(0, ModDeclaration.ID_Dossier)
    End Sub

    <Fact>
    Public Sub DeletingAnAccountOrAFolderTakesItsRecurringOperationsAndEnvelopes()
        ' An extra envelope, so the deletes below have more than the shipped rows to take.
        Sql("INSERT INTO env VALUES (3, 2, 3, 'Tournoi', 10, 30, '2027-01-01 00:00:00', 'Mensuel')")
        Using driver As New DialogDriver
            ' Showing the form can raise message boxes, and the driver takes them.
            Main.Show()
        End Using
        Main.ListBoxDossier.SelectedIndex = 0
        Main.ListBoxCompte.SelectedIndex = 0
        ' Deleting account 1 through its button also takes its recurring operations and envelopes,
        ' and blanks the balance labels.
        Main.ButtonSuppCompte.PerformClick()
        Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM auto WHERE id_compte = 1")) + CLng(Sql("SELECT COUNT(*) FROM env WHERE id_compte = 1")))
        Assert.Equal({"", "", ""}, {Main.Label6.Text, Main.Label7.Text, Main.Label8.Text})
        Main.ListBoxDossier.SelectedIndex = 1
        ' Selecting another folder and then back reloads the lists, which shows that the rows are
        ' gone and not only hidden.
        Main.ListBoxDossier.SelectedIndex = 0
        Assert.Equal(0, Main.DataGridView2.Rows.Count)
        Assert.Equal(0, Main.ListBoxEnv.Items.Count)

        Main.ListBoxDossier.SelectedIndex = 1
        Main.ListBoxCompte.SelectedIndex = 0
        ' Folder 2's delete leaves no recurring operation or envelope at all, and blanks every
        ' balance and folder total.
        Main.ButtonSuppDossier.PerformClick()
        Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM auto")) + CLng(Sql("SELECT COUNT(*) FROM env")))
        Assert.Equal(0, Main.ListBoxEnv.Items.Count)
        Assert.All({Main.Label6, Main.Label7, Main.Label8, Main.Label22, Main.Label23}, Sub(l) Assert.Equal("", l.Text))
        Main.ListBoxDossier.SelectedIndex = 0
        Assert.Equal(0, Main.DataGridView2.Rows.Count)
        Main.Close()
    End Sub

    <Fact>
    Public Sub TheLanguageIsReadAndTheWindowTranslated()
        ModLangue.Get_Langage()
        Assert.Equal("Francais", ModDeclaration.langue)
        ' Counts the entries of the [FrmMain] section in Francais.lng, which is 15.
        Dim n As Integer = ModLangue.Get_Item(ModDeclaration.langue, "FrmMain")
        Assert.Equal(15, n)
        ModLangue.Affiche_Item(n, Main)
        Assert.Equal("Dossiers", Main.Label1.Text)
        Assert.Equal("Supprimer l'operation", Main.ButtonSuppOperation.Text)
        ' Written in the system's default code page, so the accented "é" must be read back
        ' unchanged.
        File.WriteAllBytes(Path.Combine(folder, "Lang", "Accents.lng"), System.Text.Encoding.Default.GetBytes("[FrmMain]" & vbCrLf & "Label1=Opérations" & vbCrLf))
        Assert.Equal(1, ModLangue.Get_Item("Accents", "FrmMain"))
        Assert.Equal("Opérations", ModLangue.Langage_Item(0, 1))

        ' The settings file is fixed when the module starts: the one in the first current folder.
        Dim ini As String = CStr(GetType(ModLangue).GetField("Fichier", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))
        ' The language is set to one that has no .lng file; the Finally restores it, because later
        ' tests read the same file.
        ModLangue.EcrireVar("GENERAL", "Langage", ini, "Klingon")
        Try
            ModLangue.Get_Langage()
            Assert.Equal("Klingon", ModDeclaration.langue)
            Using driver As New DialogDriver
                ' A missing language file gives 0 items and one error dialog.
                Assert.Equal(0, ModLangue.Get_Item(ModDeclaration.langue, "FrmMain"))
                Assert.Contains("Unexpected error n°1246", driver.Shown.Single())
            End Using
        Finally
            ModLangue.EcrireVar("GENERAL", "Langage", ini, "Francais")
        End Try
    End Sub

    <Fact>
    Public Sub TheBankDetailsSheetShowsTheActiveAccount()
        ' The language is read first, because the sheet's menu text is translated.
        ModLangue.Get_Langage()
        ModDeclaration.ID_Compte = 3
        Dim rib As New BankDetailsForm
        rib.Show()
        Assert.Equal("Compte Manager", rib.Text)
        Assert.Equal("Fermer", rib.MnuFichier0ToolStripMenuItem.Text)
        ' The labels of account 3, in order: bank, branch, bank code, branch code, account number,
        ' key, IBAN, BIC and holder.
        Assert.Equal({"Credit Mutuel", "Agence de Roubaix", "10278", "02650", "00020035101", "65", "FR76 1027 8026 5000 0200 3510 165", "CMCIFR2A", "Tennis Club de Roubaix"},
                     {rib.label_nombanque.Text, rib.label_domicialisation.Text, rib.label_banque.Text, rib.label_indicatif.Text, rib.label_compte.Text,
                      rib.label_rib.Text, rib.label_iban.Text, rib.label_bic.Text, rib.label_titulaire.Text})
        cm_v41.My.MyProject.Forms.FrmImpressionAssistant01.Show()
        rib.MnuFichier0ToolStripMenuItem.PerformClick()
        Assert.True(rib.IsDisposed)
        ' Closing the sheet also hides the print assistant.
        Assert.False(cm_v41.My.MyProject.Forms.FrmImpressionAssistant01.Visible)
    End Sub
End Class
