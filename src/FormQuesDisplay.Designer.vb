Partial Class FormQuesDisplay
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        MyBase.Dispose(Disposing)

    End Sub
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents PanelB As System.Windows.Forms.Panel
    Friend WithEvents Panel As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC15 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC14 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC13 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC12 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC11 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC10 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC9 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC8 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC7 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC6 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC5 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC4 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC3 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC2 As System.Windows.Forms.Panel
    Friend WithEvents PanelAGC1 As System.Windows.Forms.Panel
    Friend WithEvents mnuFinishQ As System.Windows.Forms.MenuItem
    Friend WithEvents VScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSystem As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContents As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGetStart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOverview As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu2 As System.Windows.Forms.MainMenu
    Friend WithEvents InputPanel2 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents QuestionLabel As System.Windows.Forms.Label
    Friend WithEvents mnuAbandonQ As System.Windows.Forms.MenuItem
    Friend WithEvents mnuP As System.Windows.Forms.MenuItem
    Friend WithEvents mnuC As System.Windows.Forms.MenuItem
    Friend WithEvents mnuN As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormQuesDisplay))
        Me.PanelB = New System.Windows.Forms.Panel
        Me.Panel = New System.Windows.Forms.Panel
        Me.QuestionLabel = New System.Windows.Forms.Label
        Me.VScrollBar = New System.Windows.Forms.VScrollBar
        Me.PanelAGC15 = New System.Windows.Forms.Panel
        Me.PanelAGC14 = New System.Windows.Forms.Panel
        Me.PanelAGC13 = New System.Windows.Forms.Panel
        Me.PanelAGC12 = New System.Windows.Forms.Panel
        Me.PanelAGC11 = New System.Windows.Forms.Panel
        Me.PanelAGC10 = New System.Windows.Forms.Panel
        Me.PanelAGC9 = New System.Windows.Forms.Panel
        Me.PanelAGC8 = New System.Windows.Forms.Panel
        Me.PanelAGC7 = New System.Windows.Forms.Panel
        Me.PanelAGC6 = New System.Windows.Forms.Panel
        Me.PanelAGC5 = New System.Windows.Forms.Panel
        Me.PanelAGC4 = New System.Windows.Forms.Panel
        Me.PanelAGC3 = New System.Windows.Forms.Panel
        Me.PanelAGC2 = New System.Windows.Forms.Panel
        Me.PanelAGC1 = New System.Windows.Forms.Panel
        Me.MainMenu2 = New System.Windows.Forms.MainMenu
        Me.mnuSystem = New System.Windows.Forms.MenuItem
        Me.mnuFinishQ = New System.Windows.Forms.MenuItem
        Me.mnuAbandonQ = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.MenuHelp = New System.Windows.Forms.MenuItem
        Me.mnuContents = New System.Windows.Forms.MenuItem
        Me.mnuOverview = New System.Windows.Forms.MenuItem
        Me.mnuGetStart = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.mnuP = New System.Windows.Forms.MenuItem
        Me.mnuC = New System.Windows.Forms.MenuItem
        Me.mnuN = New System.Windows.Forms.MenuItem
        Me.InputPanel2 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.PanelB.Controls.Add(Me.Panel)
        Me.PanelB.Size = New System.Drawing.Size(239, 268)
        Me.Panel.BackColor = System.Drawing.Color.Ivory
        Me.Panel.Controls.Add(Me.QuestionLabel)
        Me.Panel.Controls.Add(Me.VScrollBar)
        Me.Panel.Controls.Add(Me.PanelAGC15)
        Me.Panel.Controls.Add(Me.PanelAGC14)
        Me.Panel.Controls.Add(Me.PanelAGC13)
        Me.Panel.Controls.Add(Me.PanelAGC12)
        Me.Panel.Controls.Add(Me.PanelAGC11)
        Me.Panel.Controls.Add(Me.PanelAGC10)
        Me.Panel.Controls.Add(Me.PanelAGC9)
        Me.Panel.Controls.Add(Me.PanelAGC8)
        Me.Panel.Controls.Add(Me.PanelAGC7)
        Me.Panel.Controls.Add(Me.PanelAGC6)
        Me.Panel.Controls.Add(Me.PanelAGC5)
        Me.Panel.Controls.Add(Me.PanelAGC4)
        Me.Panel.Controls.Add(Me.PanelAGC3)
        Me.Panel.Controls.Add(Me.PanelAGC2)
        Me.Panel.Controls.Add(Me.PanelAGC1)
        Me.Panel.Size = New System.Drawing.Size(240, 270)
        Me.QuestionLabel.Font = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Regular)
        Me.QuestionLabel.Size = New System.Drawing.Size(2, 2)
        Me.QuestionLabel.Text = "41. III. A. 8. a. Before the tsunami what was your yearly or monthly income from w" & _
            "ages from casual labour?"
        Me.VScrollBar.Location = New System.Drawing.Point(225, 0)
        Me.VScrollBar.Maximum = 91
        Me.VScrollBar.Size = New System.Drawing.Size(15, 270)
        Me.VScrollBar.Visible = False
        Me.PanelAGC15.Location = New System.Drawing.Point(88, 192)
        Me.PanelAGC15.Size = New System.Drawing.Size(20, 8)
        Me.PanelAGC15.Visible = False
        Me.PanelAGC14.Location = New System.Drawing.Point(52, 192)
        Me.PanelAGC14.Size = New System.Drawing.Size(20, 4)
        Me.PanelAGC14.Visible = False
        Me.PanelAGC13.Location = New System.Drawing.Point(20, 196)
        Me.PanelAGC13.Size = New System.Drawing.Size(16, 4)
        Me.PanelAGC13.Visible = False
        Me.PanelAGC12.Location = New System.Drawing.Point(168, 176)
        Me.PanelAGC12.Size = New System.Drawing.Size(16, 8)
        Me.PanelAGC12.Visible = False
        Me.PanelAGC11.Location = New System.Drawing.Point(128, 172)
        Me.PanelAGC11.Size = New System.Drawing.Size(16, 8)
        Me.PanelAGC11.Visible = False
        Me.PanelAGC10.Location = New System.Drawing.Point(100, 168)
        Me.PanelAGC10.Size = New System.Drawing.Size(16, 8)
        Me.PanelAGC10.Visible = False
        Me.PanelAGC9.Location = New System.Drawing.Point(72, 168)
        Me.PanelAGC9.Size = New System.Drawing.Size(16, 8)
        Me.PanelAGC9.Visible = False
        Me.PanelAGC8.Location = New System.Drawing.Point(44, 168)
        Me.PanelAGC8.Size = New System.Drawing.Size(16, 8)
        Me.PanelAGC8.Visible = False
        Me.PanelAGC7.Location = New System.Drawing.Point(16, 172)
        Me.PanelAGC7.Size = New System.Drawing.Size(16, 8)
        Me.PanelAGC7.Visible = False
        Me.PanelAGC6.Location = New System.Drawing.Point(164, 156)
        Me.PanelAGC6.Size = New System.Drawing.Size(20, 8)
        Me.PanelAGC6.Visible = False
        Me.PanelAGC5.Location = New System.Drawing.Point(128, 152)
        Me.PanelAGC5.Size = New System.Drawing.Size(12, 8)
        Me.PanelAGC5.Visible = False
        Me.PanelAGC4.Location = New System.Drawing.Point(100, 152)
        Me.PanelAGC4.Size = New System.Drawing.Size(16, 8)
        Me.PanelAGC4.Visible = False
        Me.PanelAGC3.Location = New System.Drawing.Point(72, 152)
        Me.PanelAGC3.Size = New System.Drawing.Size(12, 8)
        Me.PanelAGC3.Visible = False
        Me.PanelAGC2.Location = New System.Drawing.Point(48, 152)
        Me.PanelAGC2.Size = New System.Drawing.Size(12, 8)
        Me.PanelAGC2.Visible = False
        Me.PanelAGC1.Location = New System.Drawing.Point(16, 152)
        Me.PanelAGC1.Size = New System.Drawing.Size(16, 4)
        Me.PanelAGC1.Visible = False
        Me.MainMenu2.MenuItems.Add(Me.mnuSystem)
        Me.MainMenu2.MenuItems.Add(Me.MenuHelp)
        Me.MainMenu2.MenuItems.Add(Me.mnuP)
        Me.MainMenu2.MenuItems.Add(Me.mnuC)
        Me.MainMenu2.MenuItems.Add(Me.mnuN)
        Me.mnuSystem.MenuItems.Add(Me.mnuFinishQ)
        Me.mnuSystem.MenuItems.Add(Me.mnuAbandonQ)
        Me.mnuSystem.MenuItems.Add(Me.mnuExit)
        Me.mnuSystem.Text = "System"
        Me.mnuFinishQ.Text = "Finish Questionnaire"
        Me.mnuAbandonQ.Text = "Abandon Questionnaire"
        Me.mnuExit.Text = "Exit"
        Me.MenuHelp.MenuItems.Add(Me.mnuContents)
        Me.MenuHelp.MenuItems.Add(Me.mnuOverview)
        Me.MenuHelp.MenuItems.Add(Me.mnuGetStart)
        Me.MenuHelp.MenuItems.Add(Me.mnuAbout)
        Me.MenuHelp.Text = "Help"
        Me.mnuContents.Text = "Contents"
        Me.mnuOverview.Text = "Overview"
        Me.mnuGetStart.Text = "Getting Started"
        Me.mnuAbout.Text = "About TSSPDA"
        Me.mnuP.Text = "   <-  "
        Me.mnuC.Text = "  Clear "
        Me.mnuN.Text = "  ->"
        Me.Controls.Add(Me.PanelB)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu2
        Me.MinimizeBox = False
        Me.Text = "The Survey System PDA"
    End Sub
End Class
