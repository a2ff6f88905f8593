<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BankDetailsForm
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BankDetailsForm))
        Me.label_nombanque = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.label_banque = New System.Windows.Forms.Label()
        Me.label_indicatif = New System.Windows.Forms.Label()
        Me.label_compte = New System.Windows.Forms.Label()
        Me.label_rib = New System.Windows.Forms.Label()
        Me.label_domicialisation = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.label_titulaire = New System.Windows.Forms.Label()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.label_iban = New System.Windows.Forms.Label()
        Me.label_bic = New System.Windows.Forms.Label()
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.MnuFichier0ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'label_nombanque
        '
        Me.label_nombanque.AutoSize = True
        Me.label_nombanque.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_nombanque.ForeColor = System.Drawing.Color.Blue
        Me.label_nombanque.Location = New System.Drawing.Point(7, 63)
        Me.label_nombanque.Name = "label_nombanque"
        Me.label_nombanque.Size = New System.Drawing.Size(110, 13)
        Me.label_nombanque.TabIndex = 0
        Me.label_nombanque.Text = "Nom de la banque"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Location = New System.Drawing.Point(354, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(195, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "RELEVE D'IDENTITE BANCAIRE"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Location = New System.Drawing.Point(285, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(264, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "PARTIE RESERVE AU DESTINATAIRE DU RELEVE"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.Blue
        Me.Label4.Location = New System.Drawing.Point(7, 107)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(519, 39)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = resources.GetString("Label4.Text")
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.ForeColor = System.Drawing.Color.Blue
        Me.Label5.Location = New System.Drawing.Point(14, 159)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(50, 18)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Banque"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.ForeColor = System.Drawing.Color.Blue
        Me.Label6.Location = New System.Drawing.Point(63, 159)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 18)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Indicatif"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.ForeColor = System.Drawing.Color.Blue
        Me.Label7.Location = New System.Drawing.Point(112, 159)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(120, 18)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Numéro de compte"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.ForeColor = System.Drawing.Color.Blue
        Me.Label8.Location = New System.Drawing.Point(231, 159)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(52, 18)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "Clé RIB"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.ForeColor = System.Drawing.Color.Blue
        Me.Label9.Location = New System.Drawing.Point(282, 159)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(267, 18)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Domiciliation"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'label_banque
        '
        Me.label_banque.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.label_banque.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_banque.ForeColor = System.Drawing.Color.Blue
        Me.label_banque.Location = New System.Drawing.Point(14, 176)
        Me.label_banque.Name = "label_banque"
        Me.label_banque.Size = New System.Drawing.Size(50, 30)
        Me.label_banque.TabIndex = 9
        Me.label_banque.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'label_indicatif
        '
        Me.label_indicatif.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.label_indicatif.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_indicatif.ForeColor = System.Drawing.Color.Blue
        Me.label_indicatif.Location = New System.Drawing.Point(63, 176)
        Me.label_indicatif.Name = "label_indicatif"
        Me.label_indicatif.Size = New System.Drawing.Size(50, 30)
        Me.label_indicatif.TabIndex = 10
        Me.label_indicatif.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'label_compte
        '
        Me.label_compte.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.label_compte.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_compte.ForeColor = System.Drawing.Color.Blue
        Me.label_compte.Location = New System.Drawing.Point(112, 176)
        Me.label_compte.Name = "label_compte"
        Me.label_compte.Size = New System.Drawing.Size(120, 30)
        Me.label_compte.TabIndex = 11
        Me.label_compte.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'label_rib
        '
        Me.label_rib.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.label_rib.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_rib.ForeColor = System.Drawing.Color.Blue
        Me.label_rib.Location = New System.Drawing.Point(231, 176)
        Me.label_rib.Name = "label_rib"
        Me.label_rib.Size = New System.Drawing.Size(52, 30)
        Me.label_rib.TabIndex = 12
        Me.label_rib.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'label_domicialisation
        '
        Me.label_domicialisation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.label_domicialisation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_domicialisation.ForeColor = System.Drawing.Color.Blue
        Me.label_domicialisation.Location = New System.Drawing.Point(282, 176)
        Me.label_domicialisation.Name = "label_domicialisation"
        Me.label_domicialisation.Size = New System.Drawing.Size(267, 30)
        Me.label_domicialisation.TabIndex = 13
        Me.label_domicialisation.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.ForeColor = System.Drawing.Color.Blue
        Me.Label15.Location = New System.Drawing.Point(11, 230)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(195, 13)
        Me.Label15.TabIndex = 14
        Me.Label15.Text = "IDENTIFICATION INTERNATIONALE :"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.ForeColor = System.Drawing.Color.Blue
        Me.Label20.Location = New System.Drawing.Point(7, 342)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(136, 13)
        Me.Label20.TabIndex = 19
        Me.Label20.Text = "TITULAIRE DU COMPTE :"
        '
        'label_titulaire
        '
        Me.label_titulaire.AutoSize = True
        Me.label_titulaire.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_titulaire.ForeColor = System.Drawing.Color.Blue
        Me.label_titulaire.Location = New System.Drawing.Point(149, 342)
        Me.label_titulaire.Name = "label_titulaire"
        Me.label_titulaire.Size = New System.Drawing.Size(50, 13)
        Me.label_titulaire.TabIndex = 20
        Me.label_titulaire.Text = "Banque"
        '
        'PrintDocument1
        '
        '
        'Label23
        '
        Me.Label23.BackColor = System.Drawing.Color.Transparent
        Me.Label23.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label23.Location = New System.Drawing.Point(0, 57)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(566, 321)
        Me.Label23.TabIndex = 23
        '
        'Label22
        '
        Me.Label22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label22.Location = New System.Drawing.Point(14, 252)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(535, 69)
        Me.Label22.TabIndex = 24
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.ForeColor = System.Drawing.Color.Blue
        Me.Label24.Location = New System.Drawing.Point(27, 263)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(32, 13)
        Me.Label24.TabIndex = 25
        Me.Label24.Text = "IBAN"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.ForeColor = System.Drawing.Color.Blue
        Me.Label25.Location = New System.Drawing.Point(29, 289)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(61, 13)
        Me.Label25.TabIndex = 26
        Me.Label25.Text = "Code B.I.C."
        '
        'label_iban
        '
        Me.label_iban.AutoSize = True
        Me.label_iban.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_iban.ForeColor = System.Drawing.Color.Blue
        Me.label_iban.Location = New System.Drawing.Point(109, 263)
        Me.label_iban.Name = "label_iban"
        Me.label_iban.Size = New System.Drawing.Size(52, 13)
        Me.label_iban.TabIndex = 27
        Me.label_iban.Text = "Label16"
        '
        'label_bic
        '
        Me.label_bic.AutoSize = True
        Me.label_bic.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_bic.ForeColor = System.Drawing.Color.Blue
        Me.label_bic.Location = New System.Drawing.Point(109, 289)
        Me.label_bic.Name = "label_bic"
        Me.label_bic.Size = New System.Drawing.Size(52, 13)
        Me.label_bic.TabIndex = 28
        Me.label_bic.Text = "Label17"
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Enabled = True
        Me.PrintPreviewDialog1.Icon = CType(resources.GetObject("PrintPreviewDialog1.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        Me.PrintPreviewDialog1.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackgroundImage = CType(resources.GetObject("MenuStrip1.BackgroundImage"), System.Drawing.Image)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuFichier0ToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(567, 24)
        Me.MenuStrip1.TabIndex = 31
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'MnuFichier0ToolStripMenuItem
        '
        Me.MnuFichier0ToolStripMenuItem.Name = "MnuFichier0ToolStripMenuItem"
        Me.MnuFichier0ToolStripMenuItem.Size = New System.Drawing.Size(85, 20)
        Me.MnuFichier0ToolStripMenuItem.Text = "MnuFichier0"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.ShowItemToolTips = False
        Me.ToolStrip1.Size = New System.Drawing.Size(567, 33)
        Me.ToolStrip1.TabIndex = 32
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(30, 30)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        '
        'BankDetailsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(567, 379)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.label_bic)
        Me.Controls.Add(Me.label_iban)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.label_titulaire)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.label_domicialisation)
        Me.Controls.Add(Me.label_rib)
        Me.Controls.Add(Me.label_compte)
        Me.Controls.Add(Me.label_indicatif)
        Me.Controls.Add(Me.label_banque)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.label_nombanque)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BankDetailsForm"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Rib"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents label_nombanque As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents label_banque As System.Windows.Forms.Label
    Friend WithEvents label_indicatif As System.Windows.Forms.Label
    Friend WithEvents label_compte As System.Windows.Forms.Label
    Friend WithEvents label_rib As System.Windows.Forms.Label
    Friend WithEvents label_domicialisation As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents label_titulaire As System.Windows.Forms.Label
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents label_iban As System.Windows.Forms.Label
    Friend WithEvents label_bic As System.Windows.Forms.Label
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents MnuFichier0ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
End Class
