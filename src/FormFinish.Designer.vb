<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFinish
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormFinish))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnContinue = New System.Windows.Forms.Button
        Me.btnChange = New System.Windows.Forms.Button
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuSystem = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuContents = New System.Windows.Forms.MenuItem
        Me.mnuOverview = New System.Windows.Forms.MenuItem
        Me.mnuGetStart = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(108, 8)
        Me.PictureBox1.Size = New System.Drawing.Size(24, 32)
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.DodgerBlue
        Me.Label1.Location = New System.Drawing.Point(40, 48)
        Me.Label1.Size = New System.Drawing.Size(160, 24)
        Me.Label1.Text = "Questionnaire Finished! "
        '
        'btnContinue
        '
        Me.btnContinue.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnContinue.Location = New System.Drawing.Point(20, 104)
        Me.btnContinue.Size = New System.Drawing.Size(200, 20)
        Me.btnContinue.Text = "Continue with another questionnaire"
        '
        'btnChange
        '
        Me.btnChange.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnChange.Location = New System.Drawing.Point(60, 160)
        Me.btnChange.Size = New System.Drawing.Size(120, 20)
        Me.btnChange.Text = "Change to other files"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuSystem)
        Me.MainMenu1.MenuItems.Add(Me.mnuHelp)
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
        'FormFinish
        '
        Me.BackColor = System.Drawing.Color.Ivory
        Me.ClientSize = New System.Drawing.Size(240, 293)
        Me.Controls.Add(Me.btnChange)
        Me.Controls.Add(Me.btnContinue)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "The Survey System PDA"

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuSystem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContents As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOverview As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGetStart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents btnChange As System.Windows.Forms.Button
#End Region

End Class
