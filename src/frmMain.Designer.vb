Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents tiAutomat As System.Windows.Forms.Timer
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAutomat As System.Windows.Forms.MenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents btnTest1 As System.Windows.Forms.Button
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnRefresh As OpenNETCF.Windows.Forms.ButtonEx
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents htmInfo As OpenNETCF.Windows.Forms.HTMLViewer
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents pbSimple As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents btnSettingsSave As System.Windows.Forms.Button
    Friend WithEvents ckSetBack As System.Windows.Forms.CheckBox
    Friend WithEvents cboPlayer As System.Windows.Forms.ComboBox
    Friend WithEvents cboZoom As System.Windows.Forms.ComboBox
    Friend WithEvents txtReadme As System.Windows.Forms.TextBox
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents lblProg As System.Windows.Forms.Label
    Friend WithEvents lblCopy As System.Windows.Forms.Label
    Friend WithEvents btnRefreshSimple As OpenNETCF.Windows.Forms.ButtonEx

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuAutomat = New System.Windows.Forms.MenuItem
        Me.tiAutomat = New System.Windows.Forms.Timer
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.btnRefresh = New OpenNETCF.Windows.Forms.ButtonEx
        Me.lblStatus = New System.Windows.Forms.Label
        Me.htmInfo = New OpenNETCF.Windows.Forms.HTMLViewer
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.btnRefreshSimple = New OpenNETCF.Windows.Forms.ButtonEx
        Me.cboZoom = New System.Windows.Forms.ComboBox
        Me.cboPlayer = New System.Windows.Forms.ComboBox
        Me.pbSimple = New System.Windows.Forms.PictureBox
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.ckSetBack = New System.Windows.Forms.CheckBox
        Me.btnSettingsSave = New System.Windows.Forms.Button
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnTest1 = New System.Windows.Forms.Button
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.txtReadme = New System.Windows.Forms.TextBox
        Me.lblCopy = New System.Windows.Forms.Label
        Me.lblProg = New System.Windows.Forms.Label
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MenuItem1.MenuItems.Add(Me.mnuAutomat)
        Me.MenuItem1.Text = "Datei"
        Me.mnuAutomat.Text = "Automatik"
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 272)
        Me.TabPage1.Controls.Add(Me.btnRefresh)
        Me.TabPage1.Controls.Add(Me.lblStatus)
        Me.TabPage1.Controls.Add(Me.htmInfo)
        Me.TabPage1.Location = New System.Drawing.Point(4, 4)
        Me.TabPage1.Size = New System.Drawing.Size(232, 246)
        Me.TabPage1.Text = "Liste"
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter
        Me.btnRefresh.Location = New System.Drawing.Point(144, 8)
        Me.btnRefresh.Size = New System.Drawing.Size(80, 24)
        Me.btnRefresh.Text = "   Refresh"
        Me.lblStatus.Location = New System.Drawing.Point(8, 8)
        Me.lblStatus.Size = New System.Drawing.Size(184, 16)
        Me.lblStatus.Text = "lblStatus"
        Me.htmInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.htmInfo.EnableClearType = True
        Me.htmInfo.Location = New System.Drawing.Point(8, 32)
        Me.htmInfo.Size = New System.Drawing.Size(216, 208)
        Me.htmInfo.Source = ""
        Me.htmInfo.Text = "HtmlViewer1"
        Me.htmInfo.Url = ""
        Me.TabPage2.Controls.Add(Me.btnRefreshSimple)
        Me.TabPage2.Controls.Add(Me.cboZoom)
        Me.TabPage2.Controls.Add(Me.cboPlayer)
        Me.TabPage2.Controls.Add(Me.pbSimple)
        Me.TabPage2.Location = New System.Drawing.Point(4, 4)
        Me.TabPage2.Size = New System.Drawing.Size(232, 246)
        Me.TabPage2.Text = "Karte"
        Me.btnRefreshSimple.Image = CType(resources.GetObject("btnRefreshSimple.Image"), System.Drawing.Image)
        Me.btnRefreshSimple.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter
        Me.btnRefreshSimple.Location = New System.Drawing.Point(208, 8)
        Me.btnRefreshSimple.Size = New System.Drawing.Size(24, 21)
        Me.cboZoom.Location = New System.Drawing.Point(136, 8)
        Me.cboZoom.Size = New System.Drawing.Size(64, 21)
        Me.cboPlayer.Location = New System.Drawing.Point(8, 8)
        Me.cboPlayer.Size = New System.Drawing.Size(120, 21)
        Me.pbSimple.Location = New System.Drawing.Point(8, 32)
        Me.pbSimple.Size = New System.Drawing.Size(224, 208)
        Me.TabPage3.Controls.Add(Me.ckSetBack)
        Me.TabPage3.Controls.Add(Me.btnSettingsSave)
        Me.TabPage3.Controls.Add(Me.txtServer)
        Me.TabPage3.Controls.Add(Me.Label1)
        Me.TabPage3.Controls.Add(Me.btnTest1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 4)
        Me.TabPage3.Size = New System.Drawing.Size(232, 246)
        Me.TabPage3.Text = "Einstellungen"
        Me.ckSetBack.Location = New System.Drawing.Point(8, 56)
        Me.ckSetBack.Size = New System.Drawing.Size(216, 16)
        Me.ckSetBack.Text = "Zeige Hintergrundsbilder"
        Me.btnSettingsSave.Location = New System.Drawing.Point(152, 216)
        Me.btnSettingsSave.Size = New System.Drawing.Size(72, 24)
        Me.btnSettingsSave.Text = "Speichern"
        Me.txtServer.Enabled = False
        Me.txtServer.Location = New System.Drawing.Point(8, 24)
        Me.txtServer.Size = New System.Drawing.Size(216, 20)
        Me.txtServer.Text = "txtServer"
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Size = New System.Drawing.Size(112, 16)
        Me.Label1.Text = "Server-Name/IP:"
        Me.btnTest1.Enabled = False
        Me.btnTest1.Location = New System.Drawing.Point(8, 80)
        Me.btnTest1.Size = New System.Drawing.Size(136, 24)
        Me.btnTest1.Text = "Import AIRPORTS.TXT"
        Me.TabPage4.Controls.Add(Me.txtReadme)
        Me.TabPage4.Controls.Add(Me.lblCopy)
        Me.TabPage4.Controls.Add(Me.lblProg)
        Me.TabPage4.Location = New System.Drawing.Point(4, 4)
        Me.TabPage4.Size = New System.Drawing.Size(232, 246)
        Me.TabPage4.Text = "Info ..."
        Me.txtReadme.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtReadme.Location = New System.Drawing.Point(8, 72)
        Me.txtReadme.Multiline = True
        Me.txtReadme.ReadOnly = True
        Me.txtReadme.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtReadme.Size = New System.Drawing.Size(224, 168)
        Me.txtReadme.Text = "TextBox1"
        Me.lblCopy.Location = New System.Drawing.Point(8, 32)
        Me.lblCopy.Size = New System.Drawing.Size(224, 40)
        Me.lblCopy.Text = "lblCopy"
        Me.lblProg.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblProg.Location = New System.Drawing.Point(8, 8)
        Me.lblProg.Size = New System.Drawing.Size(216, 16)
        Me.lblProg.Text = "lblProg"
        Me.ClientSize = Me.TabControl1.Size
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Text = "CE-FSHost-Watch"

    End Sub

End Class
