Imports System.IO

''' <summary>Liste and Automatik: the status read from the FSHost stand-in and shown in htmInfo.</summary>
Public Class ListTests

    <Fact>
    Public Sub Refresh_ListsServerCountsWeatherAndEachPilot()
        ' One observer and two pilots, so the counts read 2/16 and 1/4 against the fixed maxima in
        ' StatusXml; speed, heading and altitude are the PilotXml defaults of 120, 270 and 3500.
        ServeStatus(StatusXml(1, PilotXml("HB-SWA", "N47° 27.00'", "E8° 33.00'"), _
                                 PilotXml("HB-JVE", "N46° 55.00'", "E7° 30.00'")))
        Using frm As frmMain = ShowMain()
            ' The time is taken on both sides of the click because the clock can pass into the
            ' next second while it runs, so the status label may show either.
            Dim before As Date = Now
            frm.btnRefresh.PerformClick()
            Dim after As Date = Now

            Dim page As String = frm.htmInfo.Source
            Assert.Contains("<b>Server: Test Session</b>", page)
            Assert.Contains("Pilots: 2/16, Observer: 1/4", page)
            Assert.Contains("Weather: LSZH 24008KT CAVOK", page)
            Assert.Contains("<b>HB-SWA</b>: LSZH (2.1 nm)", page)
            Assert.Contains("GS: 120kts, HDG: 270°, ALT: 3500'", page)
            Assert.Contains("Lat: N47° 27.00', Lon: E8° 33.00'", page)
            Assert.Contains("Lat: N46° 55.00', Lon: E7° 30.00'", page)
            Assert.Contains(frm.lblStatus.Text, {"Status " & Format(before, "HH:mm:ss"), "Status " & Format(after, "HH:mm:ss")})
        End Using
    End Sub

    <Fact>
    Public Sub Refresh_WithoutServer_ShowsErrorAndItsText()
        ' FreePort releases its port, so nothing listens there and the request fails on connect.
        Dim port As Integer = FreePort()
        WriteSettings(port)
        Using frm As frmMain = ShowMain()
            frm.btnRefresh.PerformClick()

            Assert.Equal("Error!", frm.lblStatus.Text)
            Assert.Contains("XML_Get: Exception reading Server 'http://localhost:" & port & "/xml':", frm.htmInfo.Source)
        End Using
    End Sub

    <Fact>
    Public Sub Refresh_AfterAnErrorInTheData_ListAndMapRefreshAgain()
        ' StatusXml(1) with no pilots holds an empty Players element, which the Replace drops,
        ' leaving data without a player list.
        Dim statusFile As String = ServeStatus(StatusXml(1).Replace("<Players></Players>", ""))
        Using frm As frmMain = ShowMain()
            Assert.ThrowsAny(Of Exception)(Sub() frm.btnRefresh.PerformClick())
            ' The map tab is selected first so that its button is shown when clicked.
            frm.TabControl1.SelectedIndex = 1
            Assert.ThrowsAny(Of Exception)(Sub() frm.btnRefreshSimple.PerformClick())

            File.WriteAllText(statusFile, StatusXml(0, PilotXml("HB-SWA", "N47° 27.00'", "E8° 33.00'")))
            frm.btnRefreshSimple.PerformClick()
            Assert.NotNull(frm.pbSimple.Image)
            frm.TabControl1.SelectedIndex = 0
            frm.btnRefresh.PerformClick()
            Assert.Contains("<b>HB-SWA</b>", frm.htmInfo.Source)
        End Using
    End Sub

    <Fact>
    Public Sub Automatik_OnRefreshesAtOnceEveryFiveSeconds_OffStops()
        ServeStatus(StatusXml(0, PilotXml("HB-SWA", "N47° 27.00'", "E8° 33.00'")))
        Using frm As frmMain = ShowMain()
            ' One click turns Automatik on; the asserts show the list is refreshed at once,
            ' without waiting for the 5000 ms timer, and both refresh buttons are hidden.
            frm.mnuAutomat.PerformClick()

            Assert.True(frm.mnuAutomat.Checked)
            Assert.True(frm.tiAutomat.Enabled)
            Assert.Equal(5000, frm.tiAutomat.Interval)
            Assert.False(frm.btnRefresh.Visible)
            Assert.StartsWith("Status ", frm.lblStatus.Text)
            Assert.Contains("<b>HB-SWA</b>", frm.htmInfo.Source)
            ' At zero observers the Observer line is left out; with one it shows, as in the first
            ' list test.
            Assert.DoesNotContain("Observer", frm.htmInfo.Source)
            frm.TabControl1.SelectedIndex = 1
            Assert.False(frm.btnRefreshSimple.Visible)

            frm.mnuAutomat.PerformClick()

            Assert.False(frm.tiAutomat.Enabled)
            Assert.True(frm.btnRefreshSimple.Visible)
            frm.TabControl1.SelectedIndex = 0
            Assert.True(frm.btnRefresh.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub XmlParse_ReadsCountsUnitsAndHemispheres()
        Dim fsh As New FSHost_XML
        ' The first pilot is south and west, with heading 45 and speed 250; values arrive with
        ' their units and the degree sign as the text &#176;, since PilotXml escapes its
        ' ampersand.
        fsh.XML_Text = StatusXml(3, PilotXml("N123", "S33° 56.50'", "W118° 24.00'", 45, 250), _
                                    PilotXml("HB-SWA", "N47° 27.00'", "E8° 33.00'"))
        fsh.XML_Parse()

        Assert.Equal("Test Session", fsh.FSH_ServerName)
        Assert.Equal("01:00:00", fsh.FSH_Uptime)
        Assert.Equal("Alps", fsh.FSH_SessionName)
        Assert.Equal(2, fsh.FSH_CurrentPilots)
        Assert.Equal(16, fsh.FSH_MaxPilots)
        Assert.Equal(3, fsh.FSH_CurrentObservers)
        Assert.Equal(4, fsh.FSH_MaxObservers)
        Assert.Equal("LSZH 24008KT CAVOK", fsh.FSH_Weather)
        ' UBound 1 on the zero-based array means two players, in the order sent.
        Assert.Equal(1, UBound(fsh.FSH_Players))
        With fsh.FSH_Players(0)
            Assert.Equal("N123", .PlayerName)
            Assert.Equal("Cessna 172", .Aircraft)
            Assert.Equal(45.0, .Heading)
            Assert.Equal(3500.0, .Altitude)
            Assert.Equal(250.0, .Speed)
            ' S33° 56.50' is -(33 + 56.5/60) = -33.941667 and W118° 24.00' is -(118 + 24/60) =
            ' -118.4; N47° 27' and E8° 33' give 47.45 and 8.55.
            Assert.Equal(-33.941667, .Latitude, 6)
            Assert.Equal(-118.4, .Longitude, 6)
        End With
        Assert.Equal(47.45, fsh.FSH_Players(1).Latitude, 6)
        Assert.Equal(8.55, fsh.FSH_Players(1).Longitude, 6)
    End Sub

End Class
