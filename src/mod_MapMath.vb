' Provides the geometry for map items: compass bearing and great-circle distance in nautical miles
' between latitude/longitude pairs in decimal degrees. It also converts between decimal degrees
' and text with a hemisphere letter, degrees and minutes. Format_LatLon output can be read back by
' Read_LatLon, and both take the letters as a pair such as "NS" or "EW", positive letter first.
Option Strict Off
Option Explicit On 
Module mod_MapMath

    Private Const PI As Double = 3.1415926535897931

    ''' <summary>
    ''' Gets the angle between two positions.
    ''' Ergebnis ist nur fast richtig wenn man nahe am Pol ist.
    ''' </summary>
    Public Function Angle2P(ByRef p_dblLat1 As Double, ByRef p_dblLon1 As Double, ByRef p_dblLat2 As Double, ByRef p_dblLon2 As Double) As Double
        On Error Resume Next
        Dim dblDeltaLat As Double
        Dim dblDeltaLon As Double
        Dim dblAW As Double

        dblDeltaLat = p_dblLat2 - p_dblLat1
        dblDeltaLon = p_dblLon2 - p_dblLon1

        If dblDeltaLon <> 0 Then
            dblAW = System.Math.Atan(dblDeltaLat / dblDeltaLon) * (180 / PI)
        Else
            ' Due north or south: the limit of Atan, 90 or -90 by the sign of the latitude difference.
            dblAW = 90 * Math.Sign(dblDeltaLat)
        End If

        If dblAW < -90 Then
            dblAW = -90
        End If
        If dblAW > 90 Then
            dblAW = 90
        End If
        ' Together with the subtraction from 360, this turns the math angle into a bearing
        ' clockwise from north. For +1 in both latitude and longitude, Atan gives 45, then 270 +
        ' 45 = 315, and 360 - 315 = 45. Due east gives 0, then 270, then 90, and due west gives 0,
        ' then 90, then 270.
        If dblDeltaLon >= 0 Then
            dblAW = 270 + dblAW
        Else
            dblAW = 90 + dblAW
        End If

        dblAW = 360 - dblAW


        Return dblAW

    End Function

    ''' <summary>
    ''' Gets the distance bewtween two positions in nm.
    ''' </summary>
    Public Function DistanceNM(ByRef p_dblLat1 As Double, ByRef p_dblLon1 As Double, ByRef p_dblLat2 As Double, ByRef p_dblLon2 As Double) As Double
        On Error Resume Next
        Dim dist As Double 'in deg
        Const dbl_Radius As Double = 3443.9 'Erdradius
        Dim dblResult As Double
        Dim dblLonDif As Double

        dblLonDif = p_dblLon1 - p_dblLon2

        ' Spherical law of cosines gives the cosine of the central angle. For example, from 0°, 0°
        ' to latitude 90° the sum is 0, acos gives π/2, and this becomes 90 degrees, or 5400 nm.
        dist = System.Math.Sin(deg2rad(p_dblLat1)) * System.Math.Sin(deg2rad(p_dblLat2)) + System.Math.Cos(deg2rad(p_dblLat1)) * System.Math.Cos(deg2rad(p_dblLat2)) * System.Math.Cos(deg2rad(dblLonDif))
        dist = acos(dist)
        ' The arc is turned back into degrees so that 60 nm per degree applies. Example: 1 degree
        ' of arc gives 60.
        dist = rad2deg(dist)
        dblResult = dist * 60

        Return dblResult

    End Function

    Public Function Naehe_Str(ByRef p_strNaehe As String, ByRef p_dblLatitude As Double, ByRef p_dblLongitude As Double) As String
        On Error Resume Next
        Dim f_strReturn As String

        ' A non-empty text is returned unchanged. Otherwise the position is written with whole
        ' minutes, such as N47° 30' E8° 15'.
        f_strReturn = p_strNaehe
        If Len(f_strReturn) = 0 Then
            f_strReturn = Format_LatLon(p_dblLatitude, "NS", 0) & " " & Format_LatLon(p_dblLongitude, "EW", 0)
        End If

        Naehe_Str = f_strReturn
        Err.Clear()

    End Function

    Public Function Read_LatLon(ByRef p_strValue As String, ByRef p_strPlusMinus As String) As Double
        Dim dblPart1 As Double
        Dim dblPart2 As Double
        Dim sngPlusMinus As Double
        Dim dblReturn As Double
        Dim strArr() As String
        Dim strTemp As String

        strTemp = p_strValue

        strTemp = Replace(strTemp, "°", "")
        strTemp = Replace(strTemp, "'", "")

        Try
            ' The first character is compared with the first letter of p_strPlusMinus: a match
            ' makes the result positive, and anything else makes it negative. The character is
            ' dropped in either case.
            If UCase(Left(strTemp, 1)) = UCase(Left(p_strPlusMinus, 1)) Then
                sngPlusMinus = 1
            Else
                sngPlusMinus = -1
            End If
            strTemp = Mid(strTemp, 2)
        Catch ex As Exception
            sngPlusMinus = 1
        End Try

        ' Degrees and minutes split at the first space, and missing minutes count as 0. For
        ' example, "N47° 30'" with "NS" becomes "47 30", which gives 47 + 30/60 = 47.5, while
        ' "S47° 30'" gives -47.5.
        strArr = Split(strTemp, " ", 2)
        Try
            dblPart1 = Val(strArr(0))
        Catch ex As Exception
            dblPart1 = 0
        End Try
        Try
            dblPart2 = Val(strArr(1))
        Catch exc As Exception
            dblPart2 = 0
        End Try

        dblReturn = (dblPart1 + dblPart2 / 60) * sngPlusMinus

        Return dblReturn

    End Function

    Public Function Format_LatLon(ByRef p_dblWert As Double, ByRef p_strPlusMinus As String, ByRef p_intStellen As Short) As String
        'intStellen = Minuten nach dem Komma
        On Error Resume Next
        Dim dblGrad As Integer
        Dim dblMin As Double
        Dim strReturn As String
        Dim strStellen As String

        ' Works on the absolute value and shows the sign only through the letter: the first letter
        ' for zero or positive values, the second for negative ones. For example, -47.5 with "NS"
        ' gives S47° 30'.
        dblGrad = Fix(Math.Abs(p_dblWert))
        dblMin = Math.Abs(p_dblWert) - dblGrad

        strStellen = "0"
        If p_intStellen > 0 Then
            strStellen = strStellen & "." & StrDup(p_intStellen, "0")
        End If

        If p_dblWert < 0 Then
            strReturn = Mid(p_strPlusMinus, 2, 1) & Format(dblGrad, "0") & "° " & Format(dblMin * 60#, strStellen) & "'"
        Else
            strReturn = Mid(p_strPlusMinus, 1, 1) & Format(dblGrad, "0") & "° " & Format(dblMin * 60#, strStellen) & "'"
        End If

        Return strReturn

    End Function

    Private Function acos(ByRef p_dblWert As Double) As Double
        On Error Resume Next
        ' Retrieve arccos.
        If (Math.Abs(p_dblWert) <> 1) Then
            ' Uses acos(x) = π/2 − atan(x/√(1−x²)), which divides by zero at ±1. For that reason
            ' -1 returns π and 1 leaves the default 0. For example, x = 0 gives π/2.
            acos = PI / 2 - Math.Atan(p_dblWert / Math.Sqrt(1 - (p_dblWert * p_dblWert)))

        Else
            If p_dblWert = -1 Then
                acos = PI
            End If

        End If

    End Function

    ''' <summary>
    ''' Dezimalgrad in Bogenmass
    ''' </summary>
    Private Function deg2rad(ByRef Deg As Double) As Double
        On Error Resume Next

        Return (Deg * PI / 180)

    End Function

    ''' <summary>
    ''' Bogenmass in Dezimalgrad
    ''' </summary>
    Private Function rad2deg(ByRef Rad As Double) As Double
        On Error Resume Next

        Return (Rad * 180 / PI)

    End Function

End Module
