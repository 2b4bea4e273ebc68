' Maps latitude and longitude to window X/Y coordinates through a linear scale over a geographic
' box kept in module state. Callers set the centre with Trans_Set_CenterPoint and the window
' corners with Trans_Set_WindowXY, then call Trans_Set_Area, which reads both to compute the box
' and the two scale factors. Trans_InWindow and Trans_Transform only read those results, so they
' give meaningful answers only after that sequence of calls.
Option Strict Off
Option Explicit On

Module mod_Transform

    ' Transformation von Geo- nach X-Y Koordinaten

    Private m_dblLatCenter, m_dblLonCenter As Double ' CenterPoint
    ''' <summary>
    ''' Holds the value last passed to Trans_Set_Area, which is the full degree span of the window's
    ''' shorter side, half on each side of the centre.
    ''' </summary>
    Private m_dblRadius As Double     ' halbe Kantenlaenge,auf die alles bezogen ist


    Private m_dblLat1, m_dblLat2 As Double ' Lat1=oben, Lat2=unten
    Private m_dblLon1, m_dblLon2 As Double ' Lon1=links, Lon2=rechts
    Private m_dblX1, m_dblX2 As Double     ' x1, x2
    Private m_dblY1, m_dblY2 As Double     ' y1, y2
    Private m_dblScaleL2X As Double        ' Multiplikationsfaktor
    Private m_dblScaleL2Y As Double        ' Multiplikationsfaktor

    Public Function Trans_InWindow(ByVal p_dblLatitude As Double, _
                                ByVal p_dblLongitude As Double) As Boolean
        On Error Resume Next

        ' Bounds are inclusive and assume Lat1 <= Lat2 and Lon1 <= Lon2.
        If (p_dblLatitude >= m_dblLat1) And (p_dblLatitude <= m_dblLat2) And _
            (p_dblLongitude >= m_dblLon1) And (p_dblLongitude <= m_dblLon2) Then
            Trans_InWindow = True
        Else
            Trans_InWindow = False
        End If
    End Function


    Public Function Trans_Transform(ByVal p_dblLatitude As Double, _
                                    ByVal p_dblLongitude As Double, _
                                    ByRef p_dblX As Double, _
                                    ByRef p_dblY As Double, _
                                    Optional ByVal p_blnCheckWindow As Boolean = True) As Boolean
        On Error Resume Next

        ' Transformiert Lat,Long- in X-Y Daten
        If p_blnCheckWindow Then
            ' Outside the box the result is False, with X and Y set to -1; with the check turned
            ' off, outside points are extrapolated along the same lines.
            If Not Trans_InWindow(p_dblLatitude, p_dblLongitude) Then
                Trans_Transform = False
                p_dblX = -1
                p_dblY = -1
                Exit Function
            End If
        End If

        ' With window (0,0)-(400,200), centre 50/8 and area 1, the box is Lat 49.5..50.5 and Lon
        ' 7..9 with both scales 200; the centre gives X = (8 - 7) * 200 = 200 and Y = 100,
        ' mirrored to 200 - 100 = 100.
        p_dblX = m_dblX1 + (p_dblLongitude - m_dblLon1) * m_dblScaleL2X
        p_dblY = m_dblY1 + (p_dblLatitude - m_dblLat1) * m_dblScaleL2Y
        ' Latitude grows northwards while screen Y grows downwards, so Y is mirrored within the
        ' window, between Y1 and Y2.
        p_dblY = m_dblY1 + m_dblY2 - p_dblY
        Trans_Transform = True

    End Function

    Public Sub Trans_Set_CenterPoint(ByVal p_dblLatitude As Double, _
                                    ByVal p_dblLongitude As Double)
        On Error Resume Next
        m_dblLatCenter = p_dblLatitude
        m_dblLonCenter = p_dblLongitude
    End Sub

    Public Sub Trans_Set_WindowXY(ByVal p_dblX1 As Double, _
                                ByVal p_dblY1 As Double, _
                                ByVal p_dblX2 As Double, _
                                ByVal p_dblY2 As Double)
        m_dblX1 = p_dblX1
        m_dblX2 = p_dblX2
        m_dblY1 = p_dblY1
        m_dblY2 = p_dblY2
    End Sub

    Public Sub Trans_Get_Extents(ByRef p_dblLat1 As Double, _
                                 ByRef p_dblLon1 As Double, _
                                 ByRef p_dblLat2 As Double, _
                                 ByRef p_dblLon2 As Double)
        On Error Resume Next
        p_dblLat1 = m_dblLat1
        p_dblLat2 = m_dblLat2
        p_dblLon1 = m_dblLon1
        p_dblLon2 = m_dblLon2
    End Sub

    Public Function Trans_Get_Radius() As Double
        On Error Resume Next
        Trans_Get_Radius = m_dblRadius
    End Function

    Public Sub Trans_Set_Area(ByVal p_dblArea As Double)
        On Error Resume Next

        ' Definiert den Geo-Bereich,basierend auf der Mitte + Seitenlaenge
        ' entsprechend dem Window-Seitenverhaeltnis
        Dim dblHeight As Double
        Dim dblWidth As Double

        m_dblRadius = p_dblArea
        dblHeight = m_dblY2 - m_dblY1
        dblWidth = m_dblX2 - m_dblX1
        ' The shorter window side spans p_dblArea degrees and the longer side that amount times
        ' the aspect ratio; equal sides take the second branch with a ratio of 1.
        If Math.Abs(dblHeight) < Math.Abs(dblWidth) Then
            ' Breiter als Hoch
            m_dblLat1 = m_dblLatCenter - p_dblArea / 2
            m_dblLat2 = m_dblLatCenter + p_dblArea / 2
            m_dblLon1 = m_dblLonCenter - p_dblArea * dblWidth / dblHeight / 2
            m_dblLon2 = m_dblLonCenter + p_dblArea * dblWidth / dblHeight / 2
        Else
            ' Hoeher als Breit
            m_dblLon1 = m_dblLonCenter - p_dblArea / 2
            m_dblLon2 = m_dblLonCenter + p_dblArea / 2
            m_dblLat1 = m_dblLatCenter - p_dblArea * dblHeight / dblWidth / 2
            m_dblLat2 = m_dblLatCenter + p_dblArea * dblHeight / dblWidth / 2
        End If

        ' Scales are window units per degree, e.g. 400 / 2 = 200 for a two-degree longitude span.
        m_dblScaleL2X = dblWidth / (m_dblLon2 - m_dblLon1)
        m_dblScaleL2Y = dblHeight / (m_dblLat2 - m_dblLat1)

    End Sub

End Module 'mod_Transform
