''' <summary>Karte: the map of the pilots drawn into pbSimple, and the map rules it rests on.</summary>
Public Class MapTests

    Private Const MarkColour As Integer = &HFFFF3030

    ' pbSimple is 224 x 208 px: wider than high, so at 1.0° zoom 1° of latitude spans its 208 px height.
    Private Const PxPerDegree As Double = 208

    ''' <summary>
    ''' Looks in the 7 x 7 square around the rounded point, so a mark a few pixels off its computed
    ''' place still counts.
    ''' </summary>
    Private Function HasMark(ByVal bmp As Bitmap, ByVal x As Double, ByVal y As Double) As Boolean
        For dx As Integer = -3 To 3
            For dy As Integer = -3 To 3
                If bmp.GetPixel(CInt(x) + dx, CInt(y) + dy).ToArgb() = MarkColour Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' The colour covering most pixels, taken as the map's background.
    ''' </summary>
    Private Function MostCommonColour(ByVal bmp As Bitmap) As Color
        Dim counts As New Dictionary(Of Integer, Integer)
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                Dim argb As Integer = bmp.GetPixel(x, y).ToArgb()
                counts(argb) = If(counts.ContainsKey(argb), counts(argb), 0) + 1
            Next
        Next
        Return Color.FromArgb(counts.OrderByDescending(Function(c) c.Value).First().Key)
    End Function

    Private Function RefreshMap(ByVal frm As frmMain) As Bitmap
        frm.TabControl1.SelectedIndex = 1
        frm.btnRefreshSimple.PerformClick()
        Return CType(frm.pbSimple.Image, Bitmap)
    End Function

    <Fact>
    Public Sub Refresh_ListsPilotsAndCentresOnTheChosenOne()
        ServeStatus(StatusXml(0, PilotXml("HB-AAA", "N47° 33.00'", "E8° 33.00'"), _
                                 PilotXml("HB-BBB", "N47° 21.00'", "E8° 15.00'")))
        Using frm As frmMain = ShowMain()
            Dim bmp As Bitmap = RefreshMap(frm)

            ' Pilots are listed in the order sent and the first is chosen, so HB-AAA is centred at
            ' (112, 104) of the 224 x 208 box.
            Assert.Equal(New Object() {"HB-AAA", "HB-BBB"}, frm.cboPlayer.Items.Cast(Of Object)().ToArray())
            Assert.Equal("HB-AAA", frm.cboPlayer.Text)
            Assert.True(HasMark(bmp, 112, 104))
            ' At 0.4° the white grid lines of N47° 30' and E8° 30' lie 0.05° (26 px) below and left
            ' of the centre.
            Assert.Equal(&HFFFFFFFF, bmp.GetPixel(60, 130).ToArgb())
            ' At 520 px per degree (208 / 0.4) 0.05° is 26 px: the line of N47° 30' is y = 104 +
            ' 26 = 130 and that of E8° 30' is x = 112 - 26 = 86.
            Assert.Equal(&HFFFFFFFF, bmp.GetPixel(86, 180).ToArgb())

            frm.cboZoom.SelectedIndex = 5
            Assert.Equal("1.0°", frm.cboZoom.Text)
            bmp = RefreshMap(frm)

            Assert.True(HasMark(bmp, 112, 104))
            ' HB-BBB is 0.2° south and 0.3° west of HB-AAA; at 1.0° that is 41.6 px below and 62.4
            ' px left of the centre, near (50, 146).
            Assert.True(HasMark(bmp, 112 - 0.3 * PxPerDegree, 104 + 0.2 * PxPerDegree))

            ' Centring on HB-BBB puts HB-AAA up and right and empties the old spot.
            frm.cboPlayer.SelectedIndex = 1
            bmp = RefreshMap(frm)

            Assert.Equal("HB-BBB", frm.cboPlayer.Text)
            Assert.True(HasMark(bmp, 112, 104))
            Assert.True(HasMark(bmp, 112 + 0.3 * PxPerDegree, 104 - 0.2 * PxPerDegree))
            Assert.False(HasMark(bmp, 112 - 0.3 * PxPerDegree, 104 + 0.2 * PxPerDegree))
        End Using
    End Sub

    <Fact>
    Public Sub Background_IsTheFillColourOrTheChartAsSaved()
        ServeStatus(StatusXml(0, PilotXml("HB-AAA", "N47° 27.00'", "E8° 33.00'")), "0")
        Using frm As frmMain = ShowMain()
            Assert.Equal(&HFFE7E7E7, MostCommonColour(RefreshMap(frm)).ToArgb())

            ' Saving the checked box turns the chart on for the next refresh.
            frm.TabControl1.SelectedIndex = 2
            frm.ckSetBack.Checked = True
            frm.btnSettingsSave.PerformClick()
            Dim chart As Color
            ' One pixel of the chart file stands for the expected background, which may differ by
            ' up to 6 summed over R, G and B.
            Using placeholder As New Bitmap(AppDir & "Navaid_Switzerland_2.jpg")
                chart = placeholder.GetPixel(700, 470)
            End Using

            Dim shown As Color = MostCommonColour(RefreshMap(frm))

            Assert.InRange(Math.Abs(CInt(shown.R) - chart.R) + Math.Abs(CInt(shown.G) - chart.G) + Math.Abs(CInt(shown.B) - chart.B), 0, 6)
        End Using
    End Sub

    <Fact>
    Public Sub Transform_SetsExtentsByWindowShapeWithNorthUp()
        Dim lat1, lon1, lat2, lon2, x, y As Double
        ' Centre 47° N, 8° E; the area sets the span of the window's shorter side, so at 100 x 200
        ' px the width covers 1° of longitude and the height 2° of latitude, 100 px per degree
        ' both ways.
        Trans_Set_CenterPoint(47, 8)

        Trans_Set_WindowXY(0, 0, 100, 200)
        Trans_Set_Area(1)
        Trans_Get_Extents(lat1, lon1, lat2, lon2)
        Assert.Equal({46.0, 7.5, 48.0, 8.5}, {lat1, lon1, lat2, lon2})

        ' Turned to 200 x 100, the height takes the 1° and the width 2°; the area is set again
        ' after the window changes.
        Trans_Set_WindowXY(0, 0, 200, 100)
        Trans_Set_Area(1)
        Trans_Get_Extents(lat1, lon1, lat2, lon2)
        Assert.Equal({46.5, 7.0, 47.5, 9.0}, {lat1, lon1, lat2, lon2})

        ' Y grows southward: the north-west corner (47.5, 7) maps to (0, 0), the centre to (100,
        ' 50) and the south-east corner to (200, 100).
        Assert.True(Trans_Transform(47.5, 7, x, y))
        Assert.Equal({0.0, 0.0}, {x, y})
        Trans_Transform(47, 8, x, y)
        Assert.Equal({100.0, 50.0}, {x, y})
        Trans_Transform(46.5, 9, x, y)
        Assert.Equal({200.0, 100.0}, {x, y})

        Assert.True(Trans_InWindow(46.5, 9))
        Assert.False(Trans_InWindow(47.51, 8))
        Assert.False(Trans_InWindow(47, 6.99))
        ' Outside points give False and (-1, -1) unless the fifth argument is False; then 45° N,
        ' 2° south of the centre, lands at y = 50 + 2 x 100 = 250.
        Assert.False(Trans_Transform(45, 8, x, y))
        Assert.Equal({-1.0, -1.0}, {x, y})
        Assert.True(Trans_Transform(45, 8, x, y, False))
        Assert.Equal({100.0, 250.0}, {x, y})

        ' A window below a 20 px strip: north edge at Y1, south edge at Y2.
        Trans_Set_WindowXY(0, 20, 200, 120)
        Trans_Set_Area(1)
        Trans_Transform(47.5, 7, x, y)
        Assert.Equal({0.0, 20.0}, {x, y})
        Trans_Transform(46.5, 9, x, y)
        Assert.Equal({200.0, 120.0}, {x, y})
    End Sub

    <Fact>
    Public Sub LatLon_ReadsAndFormatsHemispheres()
        ' Degrees plus minutes/60, negative for S and W, with a lower-case letter accepted and the
        ' minutes optional: S33° 56.5' gives -(33 + 56.5/60).
        Assert.Equal(47.5, Read_LatLon("N47° 30'", "NS"), 9)
        Assert.Equal(-33.941667, Read_LatLon("S33° 56.5'", "NS"), 6)
        Assert.Equal(-8.25, Read_LatLon("w8° 15'", "EW"), 9)
        Assert.Equal(47.0, Read_LatLon("N47°", "NS"), 9)

        ' The third argument is the minutes' decimals: 0.55° is 33 minutes, 0.941667° is 56.50002
        ' shown as 56.5.
        Assert.Equal("E8° 33.00'", Format_LatLon(8.55, "EW", 2))
        Assert.Equal("W8° 15'", Format_LatLon(-8.25, "EW", 0))
        Assert.Equal("S33° 56.5'", Format_LatLon(-33.941667, "NS", 1))
    End Sub

    <Fact>
    Public Sub DistanceNM_IsSixtyNmPerDegreeOfArc()
        Assert.Equal(60.0, DistanceNM(47, 8, 48, 8), 6)
    End Sub

End Class
