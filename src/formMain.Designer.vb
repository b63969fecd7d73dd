Partial Public Class formMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpenQue As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpenData As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNewData As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSystem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContents As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGetStart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOverview As System.Windows.Forms.MenuItem
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txtFilter As System.Windows.Forms.TextBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents txtFilterD As System.Windows.Forms.TextBox
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblQue As System.Windows.Forms.Label
    Friend WithEvents lblData As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(formMain))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.mnuNew = New System.Windows.Forms.MenuItem()
        Me.mnuNewData = New System.Windows.Forms.MenuItem()
        Me.mnuOpen = New System.Windows.Forms.MenuItem()
        Me.mnuOpenQue = New System.Windows.Forms.MenuItem()
        Me.mnuOpenData = New System.Windows.Forms.MenuItem()
        Me.mnuSystem = New System.Windows.Forms.MenuItem()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.mnuHelp = New System.Windows.Forms.MenuItem()
        Me.mnuContents = New System.Windows.Forms.MenuItem()
        Me.mnuOverview = New System.Windows.Forms.MenuItem()
        Me.mnuGetStart = New System.Windows.Forms.MenuItem()
        Me.mnuAbout = New System.Windows.Forms.MenuItem()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.txtFilter = New System.Windows.Forms.TextBox()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.txtFilterD = New System.Windows.Forms.TextBox()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblQue = New System.Windows.Forms.Label()
        Me.lblData = New System.Windows.Forms.Label()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuNew)
        Me.MainMenu1.MenuItems.Add(Me.mnuOpen)
        Me.MainMenu1.MenuItems.Add(Me.mnuSystem)
        Me.MainMenu1.MenuItems.Add(Me.mnuHelp)
        '
        'mnuNew
        '
        Me.mnuNew.MenuItems.Add(Me.mnuNewData)
        Me.mnuNew.Text = "New"
        '
        'mnuNewData
        '
        Me.mnuNewData.Text = "Data File"
        '
        'mnuOpen
        '
        Me.mnuOpen.MenuItems.Add(Me.mnuOpenQue)
        Me.mnuOpen.MenuItems.Add(Me.mnuOpenData)
        Me.mnuOpen.Text = "Open"
        '
        'mnuOpenQue
        '
        Me.mnuOpenQue.Text = "Question File"
        '
        'mnuOpenData
        '
        Me.mnuOpenData.Text = "Data File"
        '
        'mnuSystem
        '
        Me.mnuSystem.MenuItems.Add(Me.mnuExit)
        Me.mnuSystem.Text = "System"
        '
        'mnuExit
        '
        Me.mnuExit.Text = "Exit"
        '
        'mnuHelp
        '
        Me.mnuHelp.MenuItems.Add(Me.mnuContents)
        Me.mnuHelp.MenuItems.Add(Me.mnuOverview)
        Me.mnuHelp.MenuItems.Add(Me.mnuGetStart)
        Me.mnuHelp.MenuItems.Add(Me.mnuAbout)
        Me.mnuHelp.Text = "Help"
        '
        'mnuContents
        '
        Me.mnuContents.Text = "Contents"
        '
        'mnuOverview
        '
        Me.mnuOverview.Text = "Overview"
        '
        'mnuGetStart
        '
        Me.mnuGetStart.Text = "Getting Started"
        '
        'mnuAbout
        '
        Me.mnuAbout.Text = "About TSSPDA"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(21, 140)
        Me.PictureBox1.Size = New System.Drawing.Size(196, 150)
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Question files (*.xml)|*.xml"
        Me.OpenFileDialog1.InitialDirectory = "\My Documents\TSS"
        '
        'txtFilter
        '
        Me.txtFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtFilter.Location = New System.Drawing.Point(24, 248)
        Me.txtFilter.Size = New System.Drawing.Size(192, 20)
        Me.txtFilter.Text = """Question files (*.xml)|*.xml"""
        Me.txtFilter.Visible = False
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.InitialDirectory = "\My Documents\TSS"
        '
        'txtFilterD
        '
        Me.txtFilterD.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtFilterD.Location = New System.Drawing.Point(16, 216)
        Me.txtFilterD.Size = New System.Drawing.Size(208, 20)
        Me.txtFilterD.Text = "Data files (*.dap)|*.dap|All files (*.*)|*.*"
        Me.txtFilterD.Visible = False
        '
        'btnStart
        '
        Me.btnStart.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnStart.Location = New System.Drawing.Point(88, 118)
        Me.btnStart.Size = New System.Drawing.Size(56, 20)
        Me.btnStart.Text = "Start"
        Me.btnStart.Visible = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.DodgerBlue
        Me.Label1.Location = New System.Drawing.Point(5, 20)
        Me.Label1.Size = New System.Drawing.Size(230, 18)
        Me.Label1.Text = "Welcome to The Survey System PDA"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblQue
        '
        Me.lblQue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lblQue.Location = New System.Drawing.Point(8, 48)
        Me.lblQue.Size = New System.Drawing.Size(216, 32)
        '
        'lblData
        '
        Me.lblData.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lblData.Location = New System.Drawing.Point(8, 80)
        Me.lblData.Size = New System.Drawing.Size(216, 32)
        '
        'formMain
        '
        Me.BackColor = System.Drawing.Color.Ivory
        Me.Controls.Add(Me.lblData)
        Me.Controls.Add(Me.lblQue)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.txtFilterD)
        Me.Controls.Add(Me.txtFilter)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "The Survey System PDA"

    End Sub

End Class
