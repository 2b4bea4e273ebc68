''' <summary>
''' Shows status data on tab pages and refreshes it either by button or, in automatic mode, by a
''' timer. On load the form sets a prompt in the label, clears the HTML view, then calls
''' Init_Settings before Status_Simple_Init. The menu toggle switches modes: when checked, the
''' refresh buttons are hidden and a 5-second timer refreshes the selected tab, with text on tab 0
''' and a graphic on tab 1. Selecting tab 2 or 3 passes the form to Settings_Show or Info_Show.
''' </summary>
Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblStatus.Text = "Hier drücken -->"
        htmInfo.Clear()

        Init_Settings()

        Status_Simple_Init(Me)

        btnRefresh.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleLeft


    End Sub

#Region "Liste"

    Private Sub RefreshStatusText()
        Status_HTML_Get(lblStatus, htmInfo, mnuAutomat.Checked)
    End Sub

#End Region

#Region "Simple"

    Private Sub RefreshStatusSimple()
        ' The degree sign is stripped before the implicit conversion to Double, so "45°" becomes
        ' 45.
        Dim vZoom As Double = Replace(cboZoom.Text, "°", "")

        Status_Simple_Get(pbSimple, cboPlayer.Text, vZoom)
        ' The picture is drawn for the currently chosen player before the player list is reloaded.
        Status_Simple_Players_Get(cboPlayer)

    End Sub

#End Region

#Region "Objects"

    Private Sub tiAutomat_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tiAutomat.Tick
        ' Tabs other than 0 and 1 are left untouched on each tick.
        Select Case TabControl1.SelectedIndex
            Case 0
                RefreshStatusText()
            Case 1
                RefreshStatusSimple()
            Case 2
        End Select
    End Sub

#End Region

#Region "Buttons"

    Private Sub mnuAutomat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAutomat.Click
        mnuAutomat.Checked = Not (mnuAutomat.Checked)
        btnRefresh.Visible = Not (mnuAutomat.Checked)
        btnRefreshSimple.Visible = Not (mnuAutomat.Checked)

        ' In manual mode the timer is off, so only the refresh buttons update the views.
        If mnuAutomat.Checked = True Then
            tiAutomat.Interval = 5000
            tiAutomat.Enabled = True
            ' The first tick only comes after 5000 ms, so tab 0 is refreshed at once, while tab 1
            ' waits for that first tick.
            If TabControl1.SelectedIndex = 0 Then RefreshStatusText()
        Else
            tiAutomat.Enabled = False
        End If
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click

        RefreshStatusText()

    End Sub
    Private Sub btnTest1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTest1.Click
        Airport_Read()
        ' UBound gives the highest index of the airport array, not its element count.
        lblStatus.Text = UBound(g_arrAirports) & " Airports loaded"

    End Sub
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Select Case TabControl1.SelectedIndex
            Case 0
            Case 1
            Case 2
                Settings_Show(Me)
            Case 3
                Info_Show(Me)
        End Select
    End Sub


#End Region

    Private Sub btnSettingsSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettingsSave.Click
        Settings_Save(Me)
    End Sub
    Private Sub btnRefreshSimple_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshSimple.Click
        RefreshStatusSimple()
    End Sub
    Private Sub TabPage1_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabPage1.EnabledChanged

    End Sub
End Class
