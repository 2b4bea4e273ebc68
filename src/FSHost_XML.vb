' Fetches a status document from a game server over HTTP and decodes it into the public fields of
' this instance. The caller sets ServerURL and ServerPort, or UseProxy and ProxyURL, and calls
' XML_Get, which fills XML_Text, or fills ErrorText and empties XML_Text when the request fails.
' The caller then calls XML_Parse, which walks XML_Text with a single forward-only reader.
' XML_Parse hands that same reader to XML_Parse_Players for the Players block, so the two methods
' share the reader's position. Parse errors are shown in a message box instead of being thrown.
Imports System.Xml
Imports System.Net
Imports System.Text
Imports System.IO

''' <summary>
''' One entry of FSH_Players, filled field by field as the child elements of a Player element are
''' read.
''' </summary>
Public Structure FSHost_Player

    Dim PlayerName As String
    Dim Aircraft As String
    Dim ConnectTime As String
    Dim NearAirport As String
    Dim NearDistance As String
    Dim Altitude As Double
    Dim Heading As Double
    Dim Speed As Double
    Dim Status As String

    Dim Latitude As Double
    Dim Longitude As Double
End Structure

Public Class FSHost_XML
    ' Remote Server Information
    Public ServerURL As String
    ''' <summary>
    ''' Used only when UseProxy is False, and appended after a colon in the request URL.
    ''' </summary>
    Public ServerPort As Integer
    Public UseProxy As Boolean = False
    ''' <summary>
    ''' Used verbatim as the whole request URL, with no port or "/xml" path added.
    ''' </summary>
    Public ProxyURL As String

    ' Received XML return
    Public XML_Text As String

    ' XML return decoding
    Public FSH_ServerName As String
    Public FSH_Uptime As String
    Public FSH_SessionName As String
    Public FSH_CurrentPilots As Integer
    Public FSH_MaxPilots As Integer
    Public FSH_CurrentObservers As Integer
    Public FSH_MaxObservers As Integer
    Public FSH_Weather As String
    ''' <summary>
    ''' Rebuilt from scratch each time a Players start element is parsed.
    ''' </summary>
    Public FSH_Players() As FSHost_Player

    ' in case of error
    Public ErrorText As String


    ''' <summary>
    ''' Reads XML_Text, so XML_Get (or a direct assignment to XML_Text) must come first. Fields
    ''' whose elements are absent keep their earlier values.
    ''' </summary>
    Public Sub XML_Parse()
        Dim reader As XmlTextReader
        Try
            ' setup a namespace manager according to the defined everything namespace
            Dim nt As New NameTable
            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(nt)
            ' Registers the "fsh" prefix so prefixed names in the fragment context can be
            ' resolved.
            nsmgr.AddNamespace("fsh", "urn:sample")
            Dim context As XmlParserContext = New XmlParserContext(Nothing, nsmgr, Nothing, XmlSpace.None)

            ' create a xmlreader for the parse with a namespace manager
            reader = New XmlTextReader(Me.XML_Text, XmlNodeType.Document, context)
            ' With no resolver, the reader does not fetch external DTDs or entities referenced by
            ' the text.
            reader.XmlResolver = Nothing
            ' Skipping whitespace nodes means the single Read after a start element lands directly
            ' on its text node.
            reader.WhitespaceHandling = WhitespaceHandling.None

            Do While (reader.Read())
                Dim elementName As String = reader.Name
                Select Case (elementName)
                    Case "ServerName"
                        If reader.IsStartElement() Then
                            ' Moves onto the element's text node, whose Value is the content, for
                            ' example "MyServer".
                            reader.Read()
                            Me.FSH_ServerName = reader.Value
                        End If
                    Case "ServerRunTime"
                        If reader.IsStartElement() Then
                            reader.Read()
                            Me.FSH_Uptime = reader.Value
                        End If
                    Case "SessionName"
                        If reader.IsStartElement() Then
                            reader.Read()
                            Me.FSH_SessionName = reader.Value
                        End If
                    Case "CurrentPilots"
                        If reader.IsStartElement() Then
                            reader.Read()
                            ' The string is converted implicitly to Integer. Non-numeric text
                            ' throws, which ends the whole parse through the Catch below.
                            Me.FSH_CurrentPilots = reader.Value
                        End If
                    Case "MaxPilots"
                        If reader.IsStartElement() Then
                            reader.Read()
                            Me.FSH_MaxPilots = reader.Value
                        End If
                    Case "CurrentObservers"
                        If reader.IsStartElement() Then
                            reader.Read()
                            Me.FSH_CurrentObservers = reader.Value
                        End If
                    Case "MaxObservers"
                        If reader.IsStartElement() Then
                            reader.Read()
                            Me.FSH_MaxObservers = reader.Value
                        End If
                    Case "Weather"
                        If reader.IsStartElement() Then
                            reader.Read()
                            Me.FSH_Weather = reader.Value
                        End If
                    Case "Players"
                        If reader.IsStartElement() Then
                            ' The sub-parser advances the shared reader past the Players block, so
                            ' this loop resumes after it.
                            XML_Parse_Players(reader)
                        End If
                End Select
            Loop

        Catch e As Exception
            Dim msgText As String
            msgText = e.ToString
            MsgBox(msgText)
        End Try
    End Sub

    ''' <summary>
    ''' Consumes nodes from the caller's reader until it meets the next node named "Players", which
    ''' is the closing tag, and then returns.
    ''' </summary>
    Private Sub XML_Parse_Players(ByVal xlr As XmlTextReader)
        Try
            ' Starts with one empty slot, so the array is non-empty even when the block has no
            ' Player elements.
            ReDim FSH_Players(0)

            ' Index of the player currently being filled. The first Player start raises it to 0.
            Dim playerCount As Integer = -1
            Do While xlr.Read()
                Dim playerSel As String = xlr.Name


                Select Case playerSel
                    ' Reaching the Players end tag returns control to XML_Parse with the reader
                    ' positioned there.
                    Case "Players"
                        ' No starting/ending element possible
                        Exit Sub
                    Case "Player"
                        If xlr.IsStartElement() Then
                            playerCount = playerCount + 1
                            ' Preserve keeps earlier players. For example, a third Player grows
                            ' the array to indices 0 to 2.
                            ReDim Preserve FSH_Players(playerCount)
                        End If
                    Case "Name"
                        If xlr.IsStartElement() Then
                            xlr.Read()
                            ' Each field is written to the most recently started Player.
                            Me.FSH_Players(playerCount).PlayerName = xlr.Value
                        End If
                    Case "Aircraft"
                        If xlr.IsStartElement() Then
                            xlr.Read()
                            Me.FSH_Players(playerCount).Aircraft = xlr.Value
                        End If
                    Case "NearAirport"
                        If xlr.IsStartElement() Then
                            xlr.Read()
                            Me.FSH_Players(playerCount).NearAirport = xlr.Value
                        End If
                    Case "NearDistance"
                        If xlr.IsStartElement() Then
                            xlr.Read()
                            Me.FSH_Players(playerCount).NearDistance = xlr.Value
                        End If
                    Case "Altitude"
                        If xlr.IsStartElement() Then
                            xlr.Read()
                            ' Apostrophes are removed before conversion, for example "12'500"
                            ' becomes 12500.
                            Me.FSH_Players(playerCount).Altitude = CDbl(Replace(xlr.Value, "'", ""))
                        End If
                    Case "Heading"
                        If xlr.IsStartElement() Then
                            xlr.Read()
                            ' The reader has already decoded character references, so this matches
                            ' only the literal six-character text "&#176;".
                            Me.FSH_Players(playerCount).Heading = CDbl(Replace(xlr.Value, "&#176;", ""))
                        End If
                    Case "Speed"
                        If xlr.IsStartElement() Then
                            xlr.Read()
                            ' The unit suffix is stripped, for example "250 kts" becomes 250.
                            Me.FSH_Players(playerCount).Speed = CDbl(Replace(xlr.Value, " kts", ""))
                        End If
                    Case "Latitude"
                        If xlr.IsStartElement() Then
                            xlr.Read()
                            ' The literal "&#176;" text is turned into a degree sign before
                            ' Read_LatLon gets it. "NS" and "EW" are the hemisphere letters
                            ' allowed for each axis.
                            Me.FSH_Players(playerCount).Latitude = Read_LatLon(Replace(xlr.Value, "&#176;", "°"), "NS")
                        End If
                    Case "Longitude"
                        If xlr.IsStartElement() Then
                            xlr.Read()
                            Me.FSH_Players(playerCount).Longitude = Read_LatLon(Replace(xlr.Value, "&#176;", "°"), "EW")
                        End If
                End Select

            Loop
        Catch e As Exception
            Dim msgText As String
            msgText = e.ToString
            MsgBox(msgText)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a response was read into XML_Text, and False when the request failed.
    ''' </summary>
    Public Function XML_Get() As Boolean
        Dim strUrl As String
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse

        If UseProxy Then
            strUrl = ProxyURL
        Else
            strUrl = "http://" & ServerURL & ":" & ServerPort & "/xml"
        End If

        request = WebRequest.Create(strUrl)
        ' Five seconds, in milliseconds, before GetResponse gives up.
        request.Timeout = 5000


        Dim do_abort As Boolean = False
        Try
            response = request.GetResponse()
        Catch e As Exception
            Dim msgText As String
            msgText = "XML_Get: Exception reading Server '" & strUrl & "':" & e.ToString
            Me.ErrorText = msgText
            ' The flag replaces an early return, so the cleanup branch below still runs and
            ' empties XML_Text.
            do_abort = True
        End Try

        If Not do_abort Then
            Dim myStream As Stream = response.GetResponseStream()
            Dim encode As Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Dim readStream As New StreamReader(myStream, encode)
            ' The body is decoded as UTF-8 whatever the response declares.
            Me.XML_Text = readStream.ReadToEnd()
            readStream.Close()
            response.Close()
        Else
            ' An empty text makes a following XML_Parse read no elements.
            Me.XML_Text = ""
        End If


        ' True exactly when no exception was raised while getting the response.
        Return Not do_abort
    End Function
End Class
