Imports System.Drawing.Printing
Public Class BankDetailsForm

    Private Sub rib_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Me.Text still holds the designer title "Rib" here, so the key passed is "RibMenu"; this
        ' call must stay before the title is replaced below.
        Call ModLangue.Get_Item(ModDeclaration.langue, Me.Text & "Menu")
        ' Affiche des menus dans la langue
        Call Affiche_Menu()

        ' Titre de la feuille
        Me.Text = "Compte Manager"

        Dim ma_connection As New OleDbConnection
        Dim mon_adapter As OleDbDataAdapter
        Dim ma_dataset As New System.Data.DataSet

        ' The file is looked up in the current working directory, not the program's folder.
        ma_connection.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Directory.GetCurrentDirectory() & "\data.mdb"
        'ouverture de la connection
        ma_connection.Open()
        'création de l'adapter
        Dim requete As String = "SELECT * FROM compte where id_compte like ?"
        mon_adapter = New OleDbDataAdapter(requete, ma_connection)
        ' OLE DB matches "?" placeholders by order, not by name. With no wildcard in the value,
        ' "like" acts as an equality test.
        mon_adapter.SelectCommand.Parameters.AddWithValue("id_compte", CStr(ModDeclaration.ID_Compte))
        'remplissage dataset
        mon_adapter.Fill(ma_dataset, "compte")
        ma_connection.Close()

        ' Rows(0) throws if no account matches the ID. Fields are read by position (3 to 11), so
        ' reordering the columns of compte shifts every label.
        label_nombanque.Text = ma_dataset.Tables("compte").Rows(0).Item(3)
        label_domicialisation.Text = ma_dataset.Tables("compte").Rows(0).Item(4)
        label_banque.Text = ma_dataset.Tables("compte").Rows(0).Item(5)
        label_indicatif.Text = ma_dataset.Tables("compte").Rows(0).Item(6)
        label_compte.Text = ma_dataset.Tables("compte").Rows(0).Item(7)
        label_rib.Text = ma_dataset.Tables("compte").Rows(0).Item(8)
        label_iban.Text = ma_dataset.Tables("compte").Rows(0).Item(9)
        label_bic.Text = ma_dataset.Tables("compte").Rows(0).Item(10)
        label_titulaire.Text = ma_dataset.Tables("compte").Rows(0).Item(11)


        ma_dataset.Dispose()
        mon_adapter.Dispose()
        ma_dataset.Clear()

    End Sub


    Private Sub Affiche_Menu()
        ' Menu File
        Me.MnuFichier0ToolStripMenuItem.Text = Langage_Item(0, 1)

    End Sub


    'Declare the memoryImage variable.
    Dim memoryImage As Bitmap 'This Const stands for a Bitblt argument. 
    Private Const SRCCOPY As Integer = 13369376 'The BitBlt API is called to perform the screen capture. 
    Private Declare Function BitBlt Lib "gdi32.dll" Alias "BitBlt" ( _
    ByVal hdcDest As IntPtr, _
    ByVal nXDest As Integer, _
    ByVal nYDest As Integer, _
    ByVal nWidth As Integer, _
    ByVal nHeight As Integer, _
    ByVal hdcSrc As IntPtr, _
    ByVal nXSrc As Integer, _
    ByVal nYSrc As Integer, _
    ByVal dwRop As Integer) _
    As Long ' Take a snapshot of the current screen. 
    ''' <summary>
    ''' The copy starts below the menu and tool bars: 24 + 33 = 57, where the frame label Label23
    ''' begins, so the bars never reach the printout.
    ''' </summary>
    Private Sub CaptureScreen()
        ' Create a graphics object from the Form. 
        Dim myGraphics As Graphics = Me.CreateGraphics()
        'Create a size. 
        Dim s As Size = New Size
        'Set the Width property of the size 
        'to the Width property of the form. 
        s.Width = Me.Width
        'Set the Height property of the size to 
        'the Height property of the form, without the menu and tool bars. 
        s.Height = Me.Height - ToolStrip1.Height - MenuStrip1.Height
        'Create a Bitmap and a Graphics object. 
        'The Graphics object stores the bitmap I want to capture. 
        memoryImage = New Bitmap(s.Width, s.Height, myGraphics)
        Dim memoryGraphics As Graphics = Graphics.FromImage(memoryImage)
        'Get a handle to the device context associated with the form. 
        Dim dc1 As System.IntPtr = myGraphics.GetHdc
        'Get a handle to the device context associated with the bitmap. 
        Dim dc2 As System.IntPtr = memoryGraphics.GetHdc
        'Call the BitBlt function. 
        BitBlt(dc2, 0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height, dc1, 0, ToolStrip1.Height + MenuStrip1.Height, SRCCOPY)
        ' Each handle from GetHdc must be released before its Graphics is used again.
        myGraphics.ReleaseHdc(dc1)
        memoryGraphics.ReleaseHdc(dc2)
    End Sub
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        'The PrintPage event is raised for each page to be printed. 
        e.Graphics.DrawImage(memoryImage, 0, 0)
    End Sub
    ''' <summary>
    ''' The capture must come before Print, because PrintPage draws memoryImage and it is only set
    ''' by CaptureScreen.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        CaptureScreen()
        PrintDocument1.Print()
    End Sub
    Private Sub MnuFichier0ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFichier0ToolStripMenuItem.Click
        FrmImpressionAssistant01.Close()
        Me.Close()
    End Sub
End Class
