' Renders a simple map of player positions into a PictureBox on each status refresh.
' Status_Simple_Get fetches and parses the FSHost data and centers the view on the chosen player.
' It then configures the shared Trans_* coordinate transform and draws into a fresh bitmap, in
' order: the background colour with optional map images, a half-degree grid, and each player with
' a label and a heading arrow. The finished bitmap replaces the PictureBox image. Along the way
' Player_Index_Get stores the current player names and the matched name in module fields, which
' Status_Simple_Players_Get later reads to refill the player ComboBox while keeping the selection.
Option Explicit On 

Module mod_Status_Simple

    ' Projekt CE_FSHTrack / Monitor_Status
    '
    ' Modul mod_Status_Simple, einfache Kartendarstellung der Spieler-Positionen

    Private Structure Map_Background
        ''' <summary>
        ''' Coord* are the geographic edges of the map image in decimal degrees: Top and Bottom are
        ''' latitudes, Left and Right are longitudes. PxWidth and PxHeight give the image size in
        ''' pixels, and Draw_Map uses both sets of values to scale the image. BmpMap caches the
        ''' loaded image and BmpLoaded records that loading succeeded.
        ''' </summary>
        Dim CoordTop As Double
        Dim CoordLeft As Double
        Dim CoordRight As Double
        Dim CoordBottom As Double
        Dim Filename As String
        Dim PxWidth As Integer
        Dim PxHeight As Integer
        Dim BmpLoaded As Boolean
        Dim BmpMap As Bitmap
    End Structure

    '
    Dim PlayerList() As String
    ''' <summary>
    ''' PlayerList (declared above) and PlayerActive are filled by Player_Index_Get during drawing.
    ''' The list holds every player name from the last parse, and PlayerActive holds the name the
    ''' map is centered on. Status_Simple_Players_Get reads both, so it needs at least one completed
    ''' draw first.
    ''' </summary>
    Dim PlayerActive As String
    ''' <summary>
    ''' Background maps, set up once in Sub New. Draw_Map writes the loaded bitmap back into these
    ''' elements.
    ''' </summary>
    Dim Map_Backgrounds() As Map_Background

    ' Farben
    Dim color_Background As System.Drawing.Color = Color.FromArgb(255, Color.FromArgb(15198183))
    ''' <summary>
    ''' In each colour above and below, the inner FromArgb reads the integer as a packed colour
    ''' value, and the outer call sets alpha to 255. Every colour is therefore fully opaque,
    ''' whatever the high byte of the integer.
    ''' </summary>
    Dim color_Aircraft_Mark As System.Drawing.Color = Color.FromArgb(255, Color.FromArgb(16724016))
    Dim color_Aircraft_Label As System.Drawing.Color = Color.FromArgb(255, Color.FromArgb(16724016))
    Dim color_Grid_Line As System.Drawing.Color = Color.FromArgb(255, Color.FromArgb(16777215))
    Dim color_Grid_Label As System.Drawing.Color = Color.FromArgb(255, Color.FromArgb(4210752))

    ' Schrift
    Dim size_Aircraft_Label As Integer = 8
    ''' <summary>
    ''' Side length in pixels of the square drawn at each player; Draw_Players also uses it to
    ''' offset the label and to center the square on the position.
    ''' </summary>
    Dim size_Aircraft_Mark As Integer = 4
    Dim size_Grid_Label As Integer = 7

    ' Fonts
    Dim font_Aircraft_Label As New Font(FontFamily.GenericSansSerif, size_Aircraft_Label, FontStyle.Regular)
    Dim font_Grid_Label As New Font(FontFamily.GenericSansSerif, size_Grid_Label, FontStyle.Regular)

    ' Brush
    Dim brush_Background As New SolidBrush(color_Background)
    Dim brush_Aircraft_Label As New SolidBrush(color_Aircraft_Label)
    Dim brush_Aircraft_Mark As New SolidBrush(color_Aircraft_Mark)
    Dim brush_Grid_Line As New SolidBrush(color_Grid_Line)
    Dim brush_Grid_Label As New SolidBrush(color_Grid_Label)

    ' Pens
    Dim pen_Aircraft_Mark As New Pen(color_Aircraft_Mark)
    Dim pen_Grid_Line As New Pen(color_Grid_Line)


    ' Bildgröße
    Dim px_Size_Width As Integer
    ''' <summary>
    ''' Together with px_Size_Width, this is refreshed from the PictureBox at each draw. Draw_Raster
    ''' uses both as the length of its grid lines.
    ''' </summary>
    Dim px_Size_Height As Integer

    ''' <summary>
    ''' Runs before the module is first used and registers the single background map; Draw_Map loads
    ''' the bitmap itself lazily. To add a map, enlarge the ReDim and fill another element with its
    ''' file, pixel size and corner coordinates.
    ''' </summary>
    Sub New()
        ' Hintergrundkarten festlegen
        ReDim Map_Backgrounds(0)

        Dim idx As Integer = 0

        Map_Backgrounds(idx).Filename = modXCFUtilities.GetAppPath() & "Navaid_Switzerland_2.jpg"
        Map_Backgrounds(idx).PxWidth = 1400
        Map_Backgrounds(idx).PxHeight = 941
        ' Draw_Map passes Top/Bottom as latitude and Left/Right as longitude to Trans_Transform,
        ' so these values must keep that meaning.
        Map_Backgrounds(idx).CoordLeft = 5.84848
        Map_Backgrounds(idx).CoordTop = 47.90929
        Map_Backgrounds(idx).CoordRight = 10.58923
        Map_Backgrounds(idx).CoordBottom = 45.76548
        Map_Backgrounds(idx).BmpLoaded = False
    End Sub

    ''' <summary>
    ''' Rebuilds the combo box from PlayerList and reselects the entry equal to PlayerActive, so the
    ''' user's choice survives a refresh. With no match idx_Active stays 0, and with duplicate names
    ''' the last match is selected.
    ''' </summary>
    Sub Status_Simple_Players_Get(ByVal p_cboPlayer As System.Windows.Forms.ComboBox)
        ' Liste der Piloten aktualisieren

        Dim i As Integer
        Dim idx_Active As Integer = 0

        With p_cboPlayer
            ' Liste leeren
            .Items.Clear()

            ' PlayerActive ermitteln, um bei der Population der ComboBox den aktiven Spieler wieder selektieren zu können
            For i = 0 To UBound(PlayerList)


                ' Eintrag hinzufügen
                .Items.Add(PlayerList(i))

                ' PlayerActive is copied from PlayerList by Player_Index_Get, and this comparison
                ' is exact and case-sensitive.
                If PlayerList(i) = PlayerActive Then
                    idx_Active = i
                End If
            Next

            ' aktiven Spieler wieder auswählen
            .SelectedIndex = idx_Active

        End With

    End Sub

    ''' <summary>
    ''' Prepares both selectors before the first draw. The player box gets a single placeholder
    ''' until real names arrive, and the zoom box offers view sizes in degrees.
    ''' </summary>
    Sub Status_Simple_Init(ByRef p_frm As frmMain)
        ' einfache Kartenanzeige initialisieren

        With p_frm
            ' Datenquelle für Pilotenauswahl setzen
            .cboPlayer.Items.Clear()
            .cboPlayer.Items.Add("(Unbekannt)")
            ' The placeholder matches no player name, so Player_Index_Get falls back to index 0
            ' and the first map centers on the first player.
            .cboPlayer.SelectedIndex = 0

            ' Datenquellen für Zoomfaktor setzen
            .cboZoom.Items.Clear()
            ' Seven entries, so SelectedIndex 2 below selects "0.4°".
            With .cboZoom.Items
                .Add("0.1°")
                .Add("0.2°")
                .Add("0.4°")
                .Add("0.6°")
                .Add("0.8°")
                .Add("1.0°")
                .Add("1.5°")
            End With

            ' Zommfaktor aktualisieren
            .cboZoom.SelectedIndex = 2

        End With

    End Sub

    ''' <summary>
    ''' p_strPlayerName selects the center player, compared case-insensitively. p_dblZoom goes to
    ''' Trans_Set_Area after clamping. Exceptions thrown after the guard reach the caller, and the
    ''' Finally still clears the flag.
    ''' </summary>
    Sub Status_Simple_Get(ByRef p_pbMap As PictureBox, ByVal p_strPlayerName As String, ByVal p_dblZoom As Double)
        ' Daten holen und Grafik zurück geben
        ' Aufruf erfolgt vom Timer=tmrStatus in Form=frmMain (Hauptformular!)

        Static l_blnRunning As Boolean

        ' Sichern gegen mehrfaches Starten
        If l_blnRunning Then
            ' A call that arrives while a previous one is still drawing is dropped, not queued.
            Exit Sub
        End If
        ' The Finally below resets this flag on every way out, an error included, otherwise no
        ' later timer tick would ever draw again.
        l_blnRunning = True

        Dim l_bmpStatus As Bitmap
        Dim l_gphStatus As Graphics

        Dim l_dblLatitude As Double
        Dim l_dblLongitude As Double
        Dim l_dblZoom As Double

        Dim l_fsh_Status As FSHost_XML

        Try

            ' FSHost-Objekt aktualisieren
            l_fsh_Status = FSHOST_GetObj()


            ' prüfen, ob Lesevorgang erfolgreich war
            If l_fsh_Status.ErrorText <> "" Then
                ' On a read error, and below when nobody is online, the method returns without
                ' touching the PictureBox, so the last drawn map stays visible.
                l_blnRunning = False
                Exit Sub
            End If


            ' XML-Daten aufbereiten
            l_fsh_Status.XML_Parse()

            ' Grafik nur erzeugen, wenn Spieler vorhanden sind!
            If (l_fsh_Status.FSH_CurrentObservers + l_fsh_Status.FSH_CurrentPilots) <= 0 Then
                l_blnRunning = False
                Exit Sub

            End If


            ' Größe der Picturebox ermitteln
            With p_pbMap
                ' Read fresh on every call so the bitmap follows any resize of the PictureBox.
                ' Draw_Raster reads these module fields as well.
                px_Size_Width = .Width
                px_Size_Height = .Height
            End With

            ' lokale Bitmap erzeugen
            l_bmpStatus = New Bitmap(px_Size_Width, px_Size_Height)
            l_gphStatus = Graphics.FromImage(l_bmpStatus)

            ' neue Koordinaten ermitteln
            Player_Position_Get(l_fsh_Status, p_strPlayerName, l_dblLatitude, l_dblLongitude)

            ' Parameter
            l_dblZoom = p_dblZoom
            ' Values below 0.1 are raised to 0.1, so zero or negative input still yields a visible
            ' area; for example 0 or -1 becomes 0.1.
            If l_dblZoom < 0.1 Then
                l_dblZoom = 0.1
            End If

            ' lokalen Punkt im Mittelpunkt festlegen
            ' Größe des Darstellungsbereichs auf Bitmapgröße setzen
            ' sichtbaren Bereich festlegen
            Trans_Set_CenterPoint(l_dblLatitude, l_dblLongitude)
            ' Together with the center point set just above, these calls must run before every
            ' Draw_* call, since all of them convert coordinates through this shared transform.
            Trans_Set_WindowXY(0, 0, px_Size_Width, px_Size_Height)
            Trans_Set_Area(l_dblZoom)

            ' Hintergrundfarbe füllen
            Draw_Background(l_gphStatus, l_bmpStatus)

            ' The grid is drawn only for zoom values below 20.
            If l_dblZoom < 20 Then
                Draw_Raster(l_gphStatus, l_bmpStatus)
            End If

            ' Spieler einzeichnen
            Draw_Players(l_gphStatus, l_bmpStatus, l_fsh_Status)
            ' The Graphics is released before the bitmap is handed to the PictureBox.
            l_gphStatus.Dispose()

            ' Bitmap übernehmen, and release the one shown before
            Dim l_imgOld As Image = p_pbMap.Image
            ' The old image is captured first because this assignment replaces the reference. It
            ' is disposed only afterwards, so the PictureBox never holds a disposed bitmap.
            p_pbMap.Image = l_bmpStatus
            If Not l_imgOld Is Nothing Then l_imgOld.Dispose()

            p_pbMap.Refresh()

            l_blnRunning = False
        Finally
            l_blnRunning = False
        End Try
    End Sub

    ''' <summary>
    ''' For each player inside the visible window, draws a square mark and a two-line label with
    ''' name, altitude, speed and heading. Above 30 knots it also draws a heading arrow whose length
    ''' grows with speed.
    ''' </summary>
    Private Sub Draw_Players(ByRef p_Graph As Graphics, ByRef p_Bmp As Bitmap, ByRef p_fx As FSHost_XML)
        ' Spieler malen

        Dim y_trans As Double
        Dim x_trans As Double

        Dim i As Integer

        Dim strText As String
        Dim sizeText As SizeF

        ' Spielerliste durchgehen
        For i = 0 To UBound(p_fx.FSH_Players)
            ' Ziel: Bildausschnitt
            With p_fx
                If Trans_InWindow(.FSH_Players(i).Latitude, .FSH_Players(i).Longitude) Then

                    Trans_Transform(.FSH_Players(i).Latitude, .FSH_Players(i).Longitude, x_trans, y_trans, True)

                    ' Positions with zero or negative pixel coordinates are skipped too, even when
                    ' Trans_InWindow accepted them.
                    If x_trans > 0 And y_trans > 0 Then
                        ' Spieler vorhanden
                        ' Quadrat zeichnen
                        p_Graph.DrawRectangle(pen_Aircraft_Mark, _
                            CInt(x_trans - size_Aircraft_Mark / 2), CInt(y_trans - size_Aircraft_Mark / 2), _
                            size_Aircraft_Mark, size_Aircraft_Mark)

                        ' The label starts size_Aircraft_Mark + 2 = 6 pixels right of the mark's
                        ' center. It is shifted up by half its measured height so the two lines
                        ' sit centered on the mark.
                        strText = .FSH_Players(i).PlayerName & vbNewLine & _
                                    .FSH_Players(i).Altitude & "', " & _
                                    .FSH_Players(i).Speed & "kt, " & _
                                    .FSH_Players(i).Heading & "°"

                        ' Textgröße vorbereiten
                        sizeText = p_Graph.MeasureString(strText, font_Aircraft_Label)

                        ' Label schreiben
                        p_Graph.DrawString(strText, font_Aircraft_Label, brush_Aircraft_Label, _
                                CInt(x_trans + size_Aircraft_Mark + 2), CInt(y_trans - sizeText.Height / 2))

                        ' Kursstrich zeichnen => Bewegung anzeigen
                        Dim l_kurs_x As Double
                        Dim l_kurs_y As Double
                        Dim l_kurs_l As Double
                        Dim l_kurs_t As Double
                        Dim l_kurs_r As Double

                        Dim l_kurs_b As Double


                        ' The tip lies Speed*0.2 pixels from the mark in the heading direction.
                        ' Sin gives the x offset, and cos is subtracted from y because screen y
                        ' grows downward. Example: 200 kt at heading 90 puts the tip 40 pixels to
                        ' the right at the same height; heading 0 puts it 40 pixels straight up.
                        If .FSH_Players(i).Speed > 30 Then
                            l_kurs_x = x_trans + .FSH_Players(i).Speed * 0.2 * Math.Sin(.FSH_Players(i).Heading * 3.14159 / 180)
                            l_kurs_y = y_trans - .FSH_Players(i).Speed * 0.2 * Math.Cos(.FSH_Players(i).Heading * 3.14159 / 180)

                            ' Each barb point lies 8 pixels back from the tip, along heading minus
                            ' 15° and plus 15°. The four lines draw the shaft, both barbs and the
                            ' closing edge, giving a triangular head.
                            l_kurs_l = l_kurs_x - (8 * Math.Sin((.FSH_Players(i).Heading - 15) * 3.14159 / 180))
                            l_kurs_t = l_kurs_y + (8 * Math.Cos((.FSH_Players(i).Heading - 15) * 3.14159 / 180))
                            l_kurs_r = l_kurs_x - (8 * Math.Sin((.FSH_Players(i).Heading + 15) * 3.14159 / 180))
                            l_kurs_b = l_kurs_y + (8 * Math.Cos((.FSH_Players(i).Heading + 15) * 3.14159 / 180))

                            p_Graph.DrawLine(pen_Aircraft_Mark, CInt(x_trans), CInt(y_trans), CInt(l_kurs_x), CInt(l_kurs_y))
                            p_Graph.DrawLine(pen_Aircraft_Mark, CInt(l_kurs_l), CInt(l_kurs_t), CInt(l_kurs_x), CInt(l_kurs_y))
                            p_Graph.DrawLine(pen_Aircraft_Mark, CInt(l_kurs_r), CInt(l_kurs_b), CInt(l_kurs_x), CInt(l_kurs_y))
                            p_Graph.DrawLine(pen_Aircraft_Mark, CInt(l_kurs_r), CInt(l_kurs_b), CInt(l_kurs_l), CInt(l_kurs_t))
                        End If
                    End If
                End If
            End With
        Next


    End Sub

    ''' <summary>
    ''' Draws grid lines every 0.5 degree across the visible extents. All lines come first and all
    ''' labels afterwards, so the text is painted on top of the lines. Longitude labels sit on the
    ''' top edge, centered on their line; latitude labels sit at the left edge, vertically centered.
    ''' </summary>
    Private Sub Draw_Raster(ByRef p_Graph As Graphics, ByRef p_Bmp As Bitmap)
        ' Hintergrundraster einzeichnen

        ' Koordinatenbereich ermitteln
        Dim l_dblLatStep As Double
        Dim l_dblLonStep As Double
        Dim l_dblLat As Double
        Dim l_dblLatStart As Double
        Dim l_dblLatEnd As Double
        Dim l_dblLonStart As Double
        Dim l_dblLon As Double
        Dim l_dblLonEnd As Double

        Dim l_dblPosX As Double
        Dim l_dblPosY As Double

        ' Bereich ganzzahlig

        Trans_Get_Extents(l_dblLatStart, l_dblLonStart, l_dblLatEnd, l_dblLonEnd)

        ' l_dblLatStep is the step for both axes. Int floors, so each extent snaps down to a
        ' multiple of 0.5. Example: a start of 7.83 becomes 7.5 and an end of 8.91 becomes 8.5,
        ' giving lines at 7.5, 8.0 and 8.5. Negative values also go down, so -7.3 becomes -7.5.
        l_dblLatStep = 0.5
        l_dblLonStart = Int(l_dblLonStart / l_dblLatStep) * l_dblLatStep
        l_dblLatStart = Int(l_dblLatStart / l_dblLatStep) * l_dblLatStep

        l_dblLonEnd = Int(l_dblLonEnd / l_dblLatStep) * l_dblLatStep
        l_dblLatEnd = Int(l_dblLatEnd / l_dblLatStep) * l_dblLatStep

        l_dblLon = l_dblLonStart

        ' Each longitude is transformed at the middle latitude, and only its x is used to draw a
        ' vertical line over the full bitmap height. The snapped start can map to x <= 0, and such
        ' lines are skipped.
        Do Until l_dblLon > l_dblLonEnd
            Trans_Transform((l_dblLatStart + l_dblLatEnd) / 2, l_dblLon, l_dblPosX, l_dblPosY, False)

            If l_dblPosX > 0 Then
                p_Graph.DrawLine(pen_Grid_Line, CInt(l_dblPosX), 0, CInt(l_dblPosX), px_Size_Height)
            End If

            l_dblLon = l_dblLon + l_dblLatStep
        Loop

        l_dblLat = l_dblLatStart

        ' Same as above for latitudes: only y is used, and each line spans the full bitmap width.
        Do Until l_dblLat > l_dblLatEnd
            Trans_Transform(l_dblLat, (l_dblLonStart + l_dblLonEnd) / 2, l_dblPosX, l_dblPosY, False)

            If l_dblPosY > 0 Then
                p_Graph.DrawLine(pen_Grid_Line, 0, CInt(l_dblPosY), px_Size_Width, CInt(l_dblPosY))
            End If

            l_dblLat = l_dblLat + l_dblLatStep
        Loop

        Dim l_mapTextSize As SizeF
        Dim l_strText As String

        ' Repeats both loops for the labels, so text is drawn after, and over, every grid line.
        l_dblLon = l_dblLonStart

        Do Until l_dblLon > l_dblLonEnd
            Trans_Transform((l_dblLatStart + l_dblLatEnd) / 2, l_dblLon, l_dblPosX, l_dblPosY, False)

            If l_dblPosX > 0 Then
                ' Grid labels use zero decimals.
                l_strText = mod_MapMath.Format_LatLon(l_dblLon, "EW", 0)

                ' Wert vorbereiten
                l_mapTextSize = p_Graph.MeasureString(l_strText, font_Grid_Label)

                p_Graph.DrawString(l_strText, font_Grid_Label, brush_Grid_Label, _
                                    CInt(l_dblPosX) - l_mapTextSize.Width / 2, 1)
            End If

            l_dblLon = l_dblLon + l_dblLatStep
        Loop

        l_dblLat = l_dblLatStart

        Do Until l_dblLat > l_dblLatEnd
            Trans_Transform(l_dblLat, (l_dblLonStart + l_dblLonEnd) / 2, l_dblPosX, l_dblPosY, False)

            If l_dblPosY > 0 Then
                l_strText = mod_MapMath.Format_LatLon(l_dblLat, "NS", 0)

                ' Wert vorbereiten
                l_mapTextSize = p_Graph.MeasureString(l_strText, font_Grid_Label)

                p_Graph.DrawString(l_strText, font_Grid_Label, brush_Grid_Label, _
                                    2, CInt(l_dblPosY - l_mapTextSize.Height / 2))
            End If

            l_dblLat = l_dblLat + l_dblLatStep
        Loop


    End Sub

    ''' <summary>
    ''' Returns the coordinates of the matched player through the ByRef arguments, or those of
    ''' player 0 when no name matches. Each call also rebuilds PlayerList and PlayerActive through
    ''' Player_Index_Get.
    ''' </summary>
    Private Sub Player_Position_Get(ByVal p_fx As FSHost_XML, ByVal p_strName As String, ByRef p_dblLat As Double, ByRef p_dblLon As Double)
        ' Koordinaten des Spielers in fX ermitteln
        Dim l_idx_Player As Integer


        ' Spieler ermitteln
        l_idx_Player = Player_Index_Get(p_fx, p_strName)

        With p_fx
            p_dblLat = .FSH_Players(l_idx_Player).Latitude
            p_dblLon = .FSH_Players(l_idx_Player).Longitude
        End With
    End Sub

    ''' <summary>
    ''' Compares names case-insensitively via UCase. If several names match, the last one wins; with
    ''' no match the result is 0. As a side effect it resizes PlayerList to the player array and
    ''' stores the chosen name in PlayerActive.
    ''' </summary>
    Private Function Player_Index_Get(ByVal p_fx As FSHost_XML, ByVal p_strName As String) As Integer
        ' ID des Spielers zurückgeben
        ' Index, wenn vorhanden, otherwose 0 (der Betrachter)

        Dim i As Integer
        Dim l_idx_Player As Integer = 0

        PlayerActive = ""   ' wird hoffentlich auch gesetzt!

        ReDim PlayerList(UBound(p_fx.FSH_Players))

        For i = 0 To UBound(p_fx.FSH_Players)

            ' Name abspeichern
            PlayerList(i) = p_fx.FSH_Players(i).PlayerName


            If UCase(p_fx.FSH_Players(i).PlayerName) = UCase(p_strName) Then
                l_idx_Player = i
            End If
        Next

        PlayerActive = PlayerList(l_idx_Player)

        Return l_idx_Player

    End Function

    ''' <summary>
    ''' Fills the whole bitmap with the background colour. Map images are drawn over it only when
    ''' the showbackgrounds setting is exactly "1".
    ''' </summary>
    Private Sub Draw_Background(ByRef p_Graph As Graphics, ByRef p_Bmp As Bitmap)
        ' Hintergrund und Karten malen

        ' Hintergrundfarbe füllen
        p_Graph.FillRectangle(brush_Background, 0, 0, p_Bmp.Width, p_Bmp.Height)

        ' Karten malen?
        If g_objSettings.Item("showbackgrounds") = "1" Then
            Dim i As Integer

            For i = 0 To UBound(Map_Backgrounds)
                ' The array element is passed ByRef, so the bitmap Draw_Map loads is written back
                ' into Map_Backgrounds and reused on later draws.
                Draw_Map(p_Graph, p_Bmp, Map_Backgrounds(i))
            Next

        End If

    End Sub


    ''' <summary>
    ''' Copies the visible part of one background map into the bitmap. It converts the map's corners
    ''' to pixels, clips that rectangle to the bitmap, works out the matching source rectangle in
    ''' the image, and loads the image on first use.
    ''' </summary>
    Private Sub Draw_Map(ByRef p_Graph As Graphics, ByRef p_Bmp As Bitmap, ByRef p_Map As Map_Background)
        ' Karte malen

        Dim map_Left As Double
        Dim map_Top As Double
        Dim map_Right As Double
        Dim map_Bottom As Double

        ' Zielbereich/ Bildausschnitt auf dem Monitor
        Dim trans_Top As Double
        Dim trans_Left As Double
        Dim trans_Right As Double
        Dim trans_Bottom As Double


        ' Bildausschnitt auf Monitor
        Trans_Get_Extents(map_Top, map_Left, map_Bottom, map_Right)

        ' The map is drawn only when the window's longitude range overlaps the map's and both
        ' latitude comparisons against CoordTop and CoordBottom hold.
        If map_Left < p_Map.CoordRight And map_Right > p_Map.CoordLeft And _
            map_Top < p_Map.CoordTop And map_Bottom > p_Map.CoordBottom Then

            ' Karte ist sichtbar
            Trans_Transform(p_Map.CoordTop, p_Map.CoordLeft, trans_Left, trans_Top, False)
            Trans_Transform(p_Map.CoordBottom, p_Map.CoordRight, trans_Right, trans_Bottom, False)

            ' Pixelgröße ermitteln
            Dim x_Step As Double = (trans_Right - trans_Left) / p_Map.PxWidth
            Dim y_Step As Double = (trans_Bottom - trans_Top) / p_Map.PxHeight

            ' Ziel; Rechteck
            Dim intSourceLeft As Integer
            Dim intSourceTop As Integer
            Dim intSourceRight As Integer
            Dim intSourceBottom As Integer

            ' Quelle zielrichtig verkleinern
            intSourceLeft = Math.Max(trans_Left, 0)
            intSourceTop = Math.Max(trans_Top, 0)
            intSourceRight = Math.Min(trans_Right, p_Bmp.Width)
            intSourceBottom = Math.Min(trans_Bottom, p_Bmp.Height)

            ' clipped zielrechteck ermitteln
            Dim destinationRect As Rectangle = New Rectangle(intSourceLeft, intSourceTop, _
                intSourceRight - intSourceLeft, _
                intSourceBottom - intSourceTop)


            ' Werte auf Controller deklarieren
            Dim intSourceRectLeft As Integer
            Dim intSourceRectTop As Integer
            Dim intSourceRectRight As Integer
            Dim intSourceRectBottom As Integer

            ' Quellrechteck ermitteln
            intSourceRectLeft = Math.Max(-trans_Left, 0) / x_Step
            intSourceRectTop = Math.Max(-trans_Top, 0) / y_Step
            intSourceRectRight = Math.Min((p_Bmp.Width - trans_Left) / x_Step, p_Map.PxWidth)
            intSourceRectBottom = Math.Min((p_Bmp.Height - trans_Top) / y_Step, p_Map.PxHeight)

            ' clipped source rechteck
            Dim srcRect As Rectangle = New Rectangle(intSourceRectLeft, intSourceRectTop, _
               intSourceRectRight - intSourceRectLeft, _
               intSourceRectBottom - intSourceRectTop)

            ' The image is loaded once and kept in the array element. A failed load shows a
            ' message and leaves BmpLoaded False, so every later draw tries, and reports, again.
            If Not p_Map.BmpLoaded Then
                ' Werte lesen (Bitmaps durch GarbageCollector löschen lassen)
                Try
                    p_Map.BmpMap = New Bitmap(p_Map.Filename)
                    p_Map.BmpLoaded = True
                Catch err As Exception
                    MsgBox("Datei " + p_Map.Filename + " wurde nicht gefunden! error=" + err.ToString)
                End Try
            End If

            ' Bild einfügen
            If Not p_Map.BmpMap Is Nothing Then
                p_Graph.DrawImage(p_Map.BmpMap, destinationRect, srcRect, GraphicsUnit.Pixel)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Uses the same clipping and scaling as Draw_Map, but takes the map data as parameters and
    ''' opens the image file anew on every call instead of caching it.
    ''' </summary>
    Private Sub Draw_Map_alt(ByRef p_Graph As Graphics, ByRef p_Bmp As Bitmap, _
                         ByVal p_strFilename As String, _
                         ByVal p_intPxWidth As Integer, ByVal p_intPxHeight As Integer, _
                         ByVal p_dblLeft As Double, ByVal p_dblTop As Double, _
                         ByVal p_dblRight As Double, ByVal p_dblBottom As Double)
        ' Karte malen

        Dim tmpBmpMap As Bitmap

        Dim map_Left As Double
        Dim map_Top As Double
        Dim map_Right As Double
        Dim map_Bottom As Double

        ' Zielbereich/ Bildausschnitt auf dem Monitor
        Dim trans_Top As Double
        Dim trans_Left As Double
        Dim trans_Right As Double
        Dim trans_Bottom As Double


        ' Bildausschnitt auf Monitor
        Trans_Get_Extents(map_Top, map_Left, map_Bottom, map_Right)

        If map_Left < p_dblRight And map_Right > p_dblLeft And _
            map_Top < p_dblTop And map_Bottom > p_dblBottom Then

            ' Karte ist sichtbar
            Trans_Transform(p_dblTop, p_dblLeft, trans_Left, trans_Top, False)
            Trans_Transform(p_dblBottom, p_dblRight, trans_Right, trans_Bottom, False)

            ' Pixelgröße ermitteln
            Dim x_Step As Double = (trans_Right - trans_Left) / p_intPxWidth
            Dim y_Step As Double = (trans_Bottom - trans_Top) / p_intPxHeight

            ' Ziel; Rechteck
            Dim intSourceLeft As Integer
            Dim intSourceTop As Integer
            Dim intSourceRight As Integer
            Dim intSourceBottom As Integer

            ' Quelle zielrichtig verkleinern
            intSourceLeft = Math.Max(trans_Left, 0)
            intSourceTop = Math.Max(trans_Top, 0)
            intSourceRight = Math.Min(trans_Right, p_Bmp.Width)
            intSourceBottom = Math.Min(trans_Bottom, p_Bmp.Height)

            ' clipped zielrechteck ermitteln
            Dim destinationRect As Rectangle = New Rectangle(intSourceLeft, intSourceTop, _
                intSourceRight - intSourceLeft, _
                intSourceBottom - intSourceTop)


            ' Werte auf Controller deklarieren
            Dim intSourceRectLeft As Integer
            Dim intSourceRectTop As Integer
            Dim intSourceRectRight As Integer
            Dim intSourceRectBottom As Integer

            ' Quellrechteck ermitteln
            intSourceRectLeft = Math.Max(-trans_Left, 0) / x_Step
            intSourceRectTop = Math.Max(-trans_Top, 0) / y_Step
            intSourceRectRight = Math.Min((p_Bmp.Width - trans_Left) / x_Step, p_intPxWidth)
            intSourceRectBottom = Math.Min((p_Bmp.Height - trans_Top) / y_Step, p_intPxHeight)

            ' clipped source rechteck
            Dim srcRect As Rectangle = New Rectangle(intSourceRectLeft, intSourceRectTop, _
               intSourceRectRight - intSourceRectLeft, _
               intSourceRectBottom - intSourceRectTop)

            ' Bitmap laden, jeder Zugriff erzeugt einen GDI-Fehler!
            Try
                ' When construction fails, tmpBmpMap stays Nothing and the drawing step below is
                ' skipped.
                tmpBmpMap = New Bitmap(p_strFilename)
            Catch err As Exception
                MsgBox("Datei " + p_strFilename + " wurde nicht gefunden! error=" + err.ToString)
            End Try

            ' Bild einfügen
            If Not tmpBmpMap Is Nothing Then
                p_Graph.DrawImage(tmpBmpMap, destinationRect, srcRect, GraphicsUnit.Pixel)
            End If

        End If
    End Sub


End Module
