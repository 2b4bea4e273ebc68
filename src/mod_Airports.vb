''' <summary>
''' Loads airports, each a name with latitude and longitude in degrees, from airports.txt in the
''' application folder into the shared array, and finds them by name without regard to case.
''' Airport_Read loads only while that array is unset or holds just its unused slot 0, so a failed
''' or empty load is tried again on the next call. Entries start at index 1.
''' </summary>
Module mod_Airports

    Public g_arrAirports() As AIRPORT_TYPE

    Structure AIRPORT_TYPE
        Dim Latitude As Double
        Dim Longitude As Double
        Dim ItemName As String
    End Structure

    Private Function Airport_Index(ByRef p_strName As String) As Integer

        Dim f_intCurr As Integer
        Dim ucName As String

        ucName = UCase(p_strName)

        For f_intCurr = 1 To UBound(g_arrAirports)
            If UCase(g_arrAirports(f_intCurr).ItemName) = ucName Then
                Airport_Index = f_intCurr
                Exit Function
            End If
        Next

        Airport_Index = -1

    End Function

    ''' <summary>
    ''' An unknown name gives index -1, and an unloaded array makes UBound fail. Both exceptions are
    ''' caught, so the caller gets an empty structure with zero coordinates.
    ''' </summary>
    Public Function Airport_Item(ByRef p_strName As String) As AIRPORT_TYPE

        Try
            Airport_Item = g_arrAirports(Airport_Index(p_strName))
        Catch ex As Exception
        End Try

    End Function

    Public Sub Airport_Read()

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        Dim lngUB As Integer

        Try
            lngUB = UBound(g_arrAirports)
        Catch ex As Exception
            lngUB = 0
        End Try

        If lngUB = 0 Then 'nur laden wenn es nicht schon geladen ist.
            FSHost_Load_Airports(g_arrAirports)
        End If

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default


    End Sub

    ''' <summary>
    ''' ReDim Preserve copies the existing entries into an array one slot longer, and the new last
    ''' slot is filled.
    ''' </summary>
    Private Sub Airport_Add(ByRef p_arr() As AIRPORT_TYPE, ByVal p_strName As String, ByVal p_dblLat As Double, ByVal p_dblLon As Double)

        Dim lngID As Integer

        lngID = UBound(p_arr) + 1
        ReDim Preserve p_arr(lngID)

        With p_arr(lngID)

            .ItemName = p_strName
            .Longitude = p_dblLon
            .Latitude = p_dblLat

        End With

    End Sub

    ''' <summary>
    ''' Returns Nothing when the file cannot be opened or read, and puts the exception message in
    ''' ErrInfo.
    ''' </summary>
    Private Function Read_Text_File(ByVal p_strFilename As String, Optional ByRef ErrInfo As String = "") As String
        Dim objStream As IO.StreamReader

        Try
            objStream = New IO.StreamReader(p_strFilename)
            Dim rslt As String = objStream.ReadToEnd
            objStream.Close()
            Return rslt
        Catch ex As Exception
            ErrInfo = ex.Message
        End Try

    End Function

    Public Sub FSHost_Airports_Import()


    End Sub

    Private Sub FSHost_Load_Airports(ByRef p_arr() As AIRPORT_TYPE)

        Dim strFilename As String
        Dim strRaw As String
        Dim strLines() As String
        Dim lngA As Integer
        Dim strLine As String
        Dim strFields() As String 'EasterIsland	   -27.1083	   -109.4333	P	 85	 51	 independent state	 1 101	1.50	na	Chile	 30063	Mataveri field
        Dim strErrInfo As String

        Dim strName As String
        Dim dblLat, dblLon As Double

        ' Resetting to slot 0 keeps a reload from appending to old entries.
        ReDim p_arr(0) 'leeres Array

        strFilename = GetAppPath() & "airports.txt"

        strRaw = Read_Text_File(strFilename, strErrInfo)

        If IsNothing(strRaw) Then
            MsgBox("Error reading airports: " & strErrInfo, MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical)
            Exit Sub
        End If

        If strRaw.Length = 0 Then
            Exit Sub
        End If

        ' Lines must be separated by CR LF.
        strLines = Split(strRaw, vbNewLine)

        For lngA = 0 To UBound(strLines)

            ' On roughly one line in five, chosen at random, pending window messages are handled
            ' so the form stays responsive.
            If Rnd() > 0.8 Then
                Application.DoEvents()
            End If

            strLine = strLines(lngA)

            If strLine.Length > 0 Then
                If Left(strLine, 1) <> "#" Then
                    ' Tabs become spaces and runs of spaces shrink to one, so any mix of
                    ' whitespace separates fields. A name therefore cannot contain a space.
                    strLine = Replace(strLine, vbTab, " ")
                    Do While InStr(strLine, "  ") > 0
                        strLine = Replace(strLine, "  ", " ")
                    Loop
                    strFields = Split(strLine, " ")
                    strName = strFields(0)
                    ' Only the first three fields are used. CType reads the numbers with the
                    ' current culture's decimal separator.
                    dblLat = CType(strFields(1), Double)
                    dblLon = CType(strFields(2), Double)
                    Airport_Add(p_arr, strName, dblLat, dblLon)
                End If
            End If


        Next

    End Sub


End Module
