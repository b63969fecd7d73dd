Partial Class FormInterviewerID
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents MainMenu3 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSystem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContents As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOverview As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGetStart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents chbURL As System.Windows.Forms.CheckBox
    Friend WithEvents lblURL As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormInterviewerID))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblID = New System.Windows.Forms.Label
        Me.txtID = New System.Windows.Forms.TextBox
        Me.btnClear = New System.Windows.Forms.Button
        Me.MainMenu3 = New System.Windows.Forms.MainMenu
        Me.mnuSystem = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuContents = New System.Windows.Forms.MenuItem
        Me.mnuOverview = New System.Windows.Forms.MenuItem
        Me.mnuGetStart = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.btnOK = New System.Windows.Forms.Button
        Me.chbURL = New System.Windows.Forms.CheckBox
        Me.lblURL = New System.Windows.Forms.Label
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
        Me.Label1.Location = New System.Drawing.Point(5, 48)
        Me.Label1.Size = New System.Drawing.Size(230, 20)
        Me.Label1.Text = "Welcome to The Survey System PDA"
        '
        'lblID
        '
        Me.lblID.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lblID.Location = New System.Drawing.Point(8, 82)
        Me.lblID.Size = New System.Drawing.Size(96, 22)
        Me.lblID.Text = "Interviewer ID: "
        '
        'txtID
        '
        Me.txtID.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtID.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtID.Location = New System.Drawing.Point(96, 82)
        Me.txtID.MaxLength = 4
        Me.txtID.Multiline = True
        Me.txtID.Size = New System.Drawing.Size(38, 20)
        Me.txtID.Text = ""
        '
        'btnClear
        '
        Me.btnClear.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnClear.Location = New System.Drawing.Point(53, 168)
        Me.btnClear.Size = New System.Drawing.Size(40, 20)
        Me.btnClear.Text = "Clear"
        '
        'MainMenu3
        '
        Me.MainMenu3.MenuItems.Add(Me.mnuSystem)
        Me.MainMenu3.MenuItems.Add(Me.MenuItem3)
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
        'MenuItem3
        '
        Me.MenuItem3.MenuItems.Add(Me.mnuContents)
        Me.MenuItem3.MenuItems.Add(Me.mnuOverview)
        Me.MenuItem3.MenuItems.Add(Me.mnuGetStart)
        Me.MenuItem3.MenuItems.Add(Me.mnuAbout)
        Me.MenuItem3.Text = "Help"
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
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnOK.Location = New System.Drawing.Point(146, 168)
        Me.btnOK.Size = New System.Drawing.Size(38, 20)
        Me.btnOK.Text = "OK"
        '
        'chbURL
        '
        Me.chbURL.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.chbURL.Location = New System.Drawing.Point(8, 100)
        Me.chbURL.Size = New System.Drawing.Size(72, 24)
        Me.chbURL.Text = "Connect:"
        '
        'lblURL
        '
        Me.lblURL.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Underline)
        Me.lblURL.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblURL.Location = New System.Drawing.Point(8, 122)
        Me.lblURL.Size = New System.Drawing.Size(226, 40)
        Me.lblURL.Text = "www.datacollect.example"
        '
        'FormInterviewerID
        '
        Me.BackColor = System.Drawing.Color.Ivory
        Me.ClientSize = New System.Drawing.Size(240, 293)
        Me.Controls.Add(Me.lblURL)
        Me.Controls.Add(Me.chbURL)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.txtID)
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu3
        Me.MinimizeBox = False
        Me.Text = "The Survey System PDA"

    End Sub

End Class
