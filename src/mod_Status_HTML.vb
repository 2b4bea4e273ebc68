Option Explicit On 

''' <summary>
''' Builds the HTML status summary: server, weather and one block per pilot.
''' </summary>
Module mod_Status_HTML


    ''' <summary>
    ''' Guarded against re-entry like the map view. With p_blnAutomat set, an error shows only in
    ''' the label and the viewer keeps its last page.
    ''' </summary>
    Public Sub Status_HTML_Get(ByRef p_lblStatus As Label, ByRef p_htmStatus As OpenNETCF.Windows.Forms.HTMLViewer, ByVal p_blnAutomat As Boolean)
        ' Daten holen und Grafik zurück geben
        ' Aufruf erfolgt vom Timer=tmrStatus in Form=frmMain (Hauptformular!)

        Static l_blnRunning As Boolean = False

        ' Sichern gegen mehrfaches Starten
        If l_blnRunning Then
            Exit Sub
        End If
        ' The Finally below resets the flag on every way out, an error included.
        l_blnRunning = True

        Dim l_fsh_Status As FSHost_XML

        Dim idx_Player As Integer
        Dim str_Html As String

        Try
            ' im Label anzeigen
            p_lblStatus.Text = "Accessing Server..."
            p_lblStatus.Refresh()


            ' FSHost-Objekt aktualisieren
            l_fsh_Status = FSHOST_GetObj()

            ' Probe
            If l_fsh_Status.ErrorText <> "" Then
                ' Fehlermeldung holen
                p_lblStatus.Text = "Error!"

                ' HTML in Browser anzeigen
                ' falls kein Automat
                If Not p_blnAutomat Then
                    ' The error text is encoded like all server text, so markup in it cannot change
                    ' the page.
                    str_Html = "<html><body><small>" + Html_Encode(l_fsh_Status.ErrorText) + "</small></body></html"

                    p_htmStatus.Clear()
                    p_htmStatus.Source = str_Html
                End If

                l_blnRunning = False
                Exit Sub
            End If


            ' XML-Daten aufbereiten
            l_fsh_Status.XML_Parse()


            ' einen Eintrag je Spieler !!
            str_Html = "<b>Server: " & Html_Encode(l_fsh_Status.FSH_ServerName) & "</b><br>"

            str_Html = str_Html & "Pilots: " & l_fsh_Status.FSH_CurrentPilots & "/" & l_fsh_Status.FSH_MaxPilots
            If l_fsh_Status.FSH_CurrentObservers > 0 Then
                str_Html = str_Html & ", Observer: " & l_fsh_Status.FSH_CurrentObservers & "/" & l_fsh_Status.FSH_MaxObservers
            End If
            str_Html = str_Html & "<br>"

            If l_fsh_Status.FSH_Weather <> "" Then
                str_Html = str_Html & "Weather: " & Html_Encode(l_fsh_Status.FSH_Weather) & vbNewLine
            End If

            ' Blockumbruch
            If (l_fsh_Status.FSH_CurrentObservers + _
                l_fsh_Status.FSH_CurrentPilots) > 0 Then
                str_Html = str_Html & " " & vbNewLine

                With l_fsh_Status
                    For idx_Player = 0 To UBound(.FSH_Players)

                        ' Kopfzeile
                        str_Html = str_Html & "<b>" & Html_Encode(.FSH_Players(idx_Player).PlayerName) & "</b>: " & _
                            Html_Encode(.FSH_Players(idx_Player).NearAirport)

                        ' falls vorhanden: Distanz
                        If .FSH_Players(idx_Player).NearDistance <> "" Then
                            str_Html = str_Html & " (" & Html_Encode(.FSH_Players(idx_Player).NearDistance) & ")"
                        End If
                        str_Html = str_Html & vbNewLine

                        ' Flugzeug
                        str_Html = str_Html & Html_Encode(.FSH_Players(idx_Player).Aircraft)
                        str_Html = str_Html & vbNewLine

                        ' Geschwindigkeit 
                        str_Html = str_Html & "GS: " & .FSH_Players(idx_Player).Speed & "kts, " & _
                            "HDG: " & .FSH_Players(idx_Player).Heading & "°, " & _
                            "ALT: " & .FSH_Players(idx_Player).Altitude & "'"
                        str_Html = str_Html & vbNewLine

                        ' Position
                        str_Html = str_Html & "Lat: " & mod_MapMath.Format_LatLon(.FSH_Players(idx_Player).Latitude, "NS", 2) & _
                            ", Lon: " & mod_MapMath.Format_LatLon(.FSH_Players(idx_Player).Longitude, "EW", 2)
                        str_Html = str_Html & vbNewLine

                    Next
                End With
            End If

            str_Html = Replace(str_Html, vbNewLine, "<br>")

            ' Label aktualisieren
            str_Html = "<html><body><small>" + str_Html + "</small></body></html"

            ' Anzeige aktualisieren
            ' HTMLTextbox aktualisieren
            If str_Html <> p_htmStatus.Source Then
                ' nur, wenn sich der Text geändert hat!
                p_htmStatus.Clear()
                p_htmStatus.Source = str_Html
            End If

            ' Statuszeile aktualisieren
            p_lblStatus.Text = ""
            ' "HH" is the 24-hour clock, so 14:05:09 shows as 14:05:09.
            p_lblStatus.Text = "Status " & Format(Now, "HH:mm:ss")

            l_blnRunning = False
        Finally
            l_blnRunning = False
        End Try
    End Sub

    Private Function Html_Encode(ByVal p_strText As String) As String
        ' Text für die HTML-Anzeige maskieren
        If p_strText Is Nothing Then
            Return ""
        End If
        ' "&" must be replaced first. Otherwise the "&" in the entities added later would be
        ' encoded again, turning "<" into "&amp;lt;".
        Return p_strText.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

End Module
