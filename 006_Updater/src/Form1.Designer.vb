<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.btnHide = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.pgMain = New System.Windows.Forms.ProgressBar
        Me.TabControlMain = New System.Windows.Forms.TabControl
        Me.TabDownload = New System.Windows.Forms.TabPage
        Me.TabUptodate = New System.Windows.Forms.TabPage
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnUptodateClose = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.TabInstall = New System.Windows.Forms.TabPage
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnInstallClose = New System.Windows.Forms.Button
        Me.btnInstall = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.TabControlMain.SuspendLayout()
        Me.TabDownload.SuspendLayout()
        Me.TabUptodate.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabInstall.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Aurora Updater"
        Me.NotifyIcon1.Visible = True
        '
        'btnHide
        '
        Me.btnHide.Location = New System.Drawing.Point(317, 72)
        Me.btnHide.Name = "btnHide"
        Me.btnHide.Size = New System.Drawing.Size(75, 23)
        Me.btnHide.TabIndex = 3
        Me.btnHide.Text = "&Hide"
        Me.btnHide.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(398, 72)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Start"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(5, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Status:"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(51, 5)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(117, 13)
        Me.lblStatus.TabIndex = 6
        Me.lblStatus.Text = "Checking for updates..."
        '
        'pgMain
        '
        Me.pgMain.Location = New System.Drawing.Point(5, 30)
        Me.pgMain.Name = "pgMain"
        Me.pgMain.Size = New System.Drawing.Size(468, 15)
        Me.pgMain.TabIndex = 7
        '
        'TabControlMain
        '
        Me.TabControlMain.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.TabControlMain.Controls.Add(Me.TabDownload)
        Me.TabControlMain.Controls.Add(Me.TabUptodate)
        Me.TabControlMain.Controls.Add(Me.TabInstall)
        Me.TabControlMain.Location = New System.Drawing.Point(-4, -4)
        Me.TabControlMain.Name = "TabControlMain"
        Me.TabControlMain.SelectedIndex = 0
        Me.TabControlMain.Size = New System.Drawing.Size(487, 127)
        Me.TabControlMain.TabIndex = 8
        '
        'TabDownload
        '
        Me.TabDownload.Controls.Add(Me.pgMain)
        Me.TabDownload.Controls.Add(Me.btnHide)
        Me.TabDownload.Controls.Add(Me.lblStatus)
        Me.TabDownload.Controls.Add(Me.btnCancel)
        Me.TabDownload.Controls.Add(Me.Label1)
        Me.TabDownload.Location = New System.Drawing.Point(4, 4)
        Me.TabDownload.Name = "TabDownload"
        Me.TabDownload.Padding = New System.Windows.Forms.Padding(3)
        Me.TabDownload.Size = New System.Drawing.Size(479, 101)
        Me.TabDownload.TabIndex = 0
        Me.TabDownload.Text = "TabPage1"
        '
        'TabUptodate
        '
        Me.TabUptodate.Controls.Add(Me.Label3)
        Me.TabUptodate.Controls.Add(Me.btnUptodateClose)
        Me.TabUptodate.Controls.Add(Me.Label2)
        Me.TabUptodate.Controls.Add(Me.PictureBox1)
        Me.TabUptodate.Location = New System.Drawing.Point(4, 4)
        Me.TabUptodate.Name = "TabUptodate"
        Me.TabUptodate.Padding = New System.Windows.Forms.Padding(3)
        Me.TabUptodate.Size = New System.Drawing.Size(479, 101)
        Me.TabUptodate.TabIndex = 1
        Me.TabUptodate.Text = "TabPage2"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(90, 30)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(383, 39)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Your current installation is up-to-date. Please run updater regularly to get the " & _
            "latest updates."
        '
        'btnUptodateClose
        '
        Me.btnUptodateClose.Location = New System.Drawing.Point(364, 72)
        Me.btnUptodateClose.Name = "btnUptodateClose"
        Me.btnUptodateClose.Size = New System.Drawing.Size(109, 23)
        Me.btnUptodateClose.TabIndex = 2
        Me.btnUptodateClose.Text = "Close"
        Me.btnUptodateClose.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(90, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(165, 18)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Aurora is Up-to-date!"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox1.Location = New System.Drawing.Point(6, 7)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(84, 84)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'TabInstall
        '
        Me.TabInstall.Controls.Add(Me.Label5)
        Me.TabInstall.Controls.Add(Me.btnInstallClose)
        Me.TabInstall.Controls.Add(Me.btnInstall)
        Me.TabInstall.Controls.Add(Me.Label4)
        Me.TabInstall.Controls.Add(Me.PictureBox2)
        Me.TabInstall.Location = New System.Drawing.Point(4, 4)
        Me.TabInstall.Name = "TabInstall"
        Me.TabInstall.Padding = New System.Windows.Forms.Padding(3)
        Me.TabInstall.Size = New System.Drawing.Size(479, 101)
        Me.TabInstall.TabIndex = 2
        Me.TabInstall.Text = "TabPage3"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(105, 31)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(368, 38)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "New updates have been downloaded and are ready for install. Please close Aurora b" & _
            "efore installing these updates."
        '
        'btnInstallClose
        '
        Me.btnInstallClose.Location = New System.Drawing.Point(398, 72)
        Me.btnInstallClose.Name = "btnInstallClose"
        Me.btnInstallClose.Size = New System.Drawing.Size(75, 23)
        Me.btnInstallClose.TabIndex = 3
        Me.btnInstallClose.Text = "Close"
        Me.btnInstallClose.UseVisualStyleBackColor = True
        '
        'btnInstall
        '
        Me.btnInstall.Location = New System.Drawing.Point(287, 72)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(105, 23)
        Me.btnInstall.TabIndex = 2
        Me.btnInstall.Text = "Install"
        Me.btnInstall.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(105, 3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(233, 18)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Updates are Ready for Install!"
        '
        'PictureBox2
        '
        Me.PictureBox2.BackgroundImage = CType(resources.GetObject("PictureBox2.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox2.Location = New System.Drawing.Point(3, 3)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(96, 96)
        Me.PictureBox2.TabIndex = 0
        Me.PictureBox2.TabStop = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(477, 126)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControlMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Aurora Updater"
        Me.TabControlMain.ResumeLayout(False)
        Me.TabDownload.ResumeLayout(False)
        Me.TabDownload.PerformLayout()
        Me.TabUptodate.ResumeLayout(False)
        Me.TabUptodate.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabInstall.ResumeLayout(False)
        Me.TabInstall.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents btnHide As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents pgMain As System.Windows.Forms.ProgressBar
    Friend WithEvents TabControlMain As System.Windows.Forms.TabControl
    Friend WithEvents TabDownload As System.Windows.Forms.TabPage
    Friend WithEvents TabUptodate As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnUptodateClose As System.Windows.Forms.Button
    Friend WithEvents TabInstall As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnInstallClose As System.Windows.Forms.Button
    Friend WithEvents btnInstall As System.Windows.Forms.Button

End Class
