Option Compare Text
Option Strict Off
Option Explicit On

Module modXCFUtilities
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer
    Private Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Integer, ByRef lpExitCode As Integer) As Integer
    Private Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" (ByVal lpszLongPath As String, ByVal lpszShortPath As String, ByVal cchBuffer As Integer) As Integer

#Region "Inifile"
    ''' <summary>
    ''' The "A" aliases are the ANSI entry points, and Declare passes String parameters to them
    ''' as ANSI text.
    ''' </summary>
    Private Declare Function GetPrivateProfileInt Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
#End Region

    Private Declare Function OemToChar Lib "user32" Alias "OemToCharA" (ByVal lpszSrc As String, ByVal lpszDst As String) As Integer
    Private Declare Function CharToOem Lib "user32" Alias "CharToOemA" (ByVal lpszSrc As String, ByVal lpszDst As String) As Integer

    Public Function IIf(ByVal p_blnEval As Boolean, ByVal p_strTrue As String, ByVal p_strFalse As String) As String
        If p_blnEval Then
            IIf = p_strTrue
        Else
            IIf = p_strFalse
        End If
    End Function
    Public Function IIf(ByVal p_blnEval As Boolean, ByVal p_dblTrue As Double, ByVal p_dblFalse As Double) As Double
        If p_blnEval Then
            IIf = p_dblTrue
        Else
            IIf = p_dblFalse
        End If
    End Function
    Public Function IIf(ByVal p_blnEval As Boolean, ByVal p_intTrue As Integer, ByVal p_intFalse As Integer) As Integer
        If p_blnEval Then
            IIf = p_intTrue
        Else
            IIf = p_intFalse
        End If
    End Function
    Public Function GetAppPath() As String
        Dim l_strApp As String
        Dim l_strVorerst As String

        ' The first module of the executing assembly is the file the code runs from. Its
        ' folder is returned with a trailing directory separator.
        l_strApp = System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName
        l_strVorerst = System.IO.Path.GetDirectoryName(l_strApp)
        If Right(l_strVorerst, 1) <> IO.Path.DirectorySeparatorChar Then l_strVorerst = l_strVorerst & IO.Path.DirectorySeparatorChar

        GetAppPath = l_strVorerst
    End Function
    Public Function CountStr(ByRef p_strSucheIn As String, ByRef p_strSucheNach As String) As Integer
        '------------------------------------------------------------------------------
        'Name   : CountStr
        'Zweck  : Zählt die Anzahl p_strSucheNach in p_strSucheIn
        'History: 001  -  13.10.1998
        '------------------------------------------------------------------------------
        On Error Resume Next
        Dim l_intVorkomm As Integer
        Dim l_intFund As Integer

        ' The count starts at 1, so the result is the number of matches plus one. The text
        ' "a,b,c" searched for "," returns 3.
        l_intVorkomm = 1
        l_intFund = 1
        Do While l_intFund > 0
            l_intFund = InStr(l_intFund, p_strSucheIn, p_strSucheNach, CompareMethod.Text)
            If l_intFund > 0 Then
                ' The search resumes after the whole match, so matches do not overlap and
                ' "aaaa" searched for "aa" counts two. Text comparison ignores case.
                l_intFund = l_intFund + Len(p_strSucheNach)
                l_intVorkomm = l_intVorkomm + 1
            End If
        Loop

        CountStr = l_intVorkomm

    End Function
    Public Function ChkSumEasy(ByRef p_strNr As String) As String
        '------------------------------------------------------------------------------
        'Name   : ChkSumEasy
        'Zweck  : Prüft eine Nummer auf Plausibilität durch eine simple Prüfsumme
        'History: 001  -  13.10.1998
        '------------------------------------------------------------------------------
        On Error Resume Next
        Dim l_strZiffer As String
        Dim l_intZi As Integer
        Dim l_intPos As Integer
        Dim l_intPru As Integer

        ' Digit weights are the position modulo 10, so the tenth, twentieth and later such
        ' digits have weight 0. For "12": (9 + 1*1) Mod 10 = 0, then (0 + 2*2) Mod 10 = 4,
        ' result "4". An empty number returns "9".
        l_intPru = 9
        For l_intPos = 1 To Len(p_strNr)
            l_intZi = CInt(Mid(p_strNr, l_intPos, 1))      'Zif. aus Pos
            l_intPru = (l_intPru + l_intZi * (l_intPos Mod 10)) Mod 10     'Berechnen
        Next l_intPos

        ' Str puts a leading space before a non-negative number. Trim removes it so a single
        ' character comes back.
        l_strZiffer = Trim(Str(l_intPru))
        ChkSumEasy = l_strZiffer
    End Function
    Public Function RGB_Brighten(ByRef p_lngColor As Integer, ByRef p_dblFaktor As Double) As Integer
        '------------------------------------------------------------------------------
        'Name   : RGB_Brighten
        'Zweck  : Berechnet eine neue Farbe in Abhängigkeit von deren Helligkeitsänderung
        'History: 001  -  24.05.1999  - Erstellt
        '------------------------------------------------------------------------------
        On Error Resume Next
        Dim l_intR As Integer
        Dim l_intG As Integer
        Dim l_intB As Integer
        Dim l_strHex As String

        ' Hex gives the colour's bytes high byte first, so l_intR receives the highest of the
        ' three bytes and l_intB the lowest. Padding to six digits keeps each pair aligned for
        ' dark colours.
        l_strHex = Right("000000" & Hex(p_lngColor), 6)
        l_intR = CInt(Val("&h" + Mid(l_strHex, 1, 2)))
        l_intG = CInt(Val("&h" + Mid(l_strHex, 3, 2)))
        l_intB = CInt(Val("&h" + Mid(l_strHex, 5, 2)))

        ' A factor of 50 leaves the colour unchanged, 0 scales every channel to black and 100
        ' moves it fully to 255. For a channel of 200, factor 25 gives 100 and factor 75 gives
        ' 227.5, which CInt rounds to 228.
        If p_dblFaktor < 50 Then
            l_intB = CInt(1.0 * l_intB * (p_dblFaktor / 50.0))
            l_intG = CInt(1.0 * l_intG * (p_dblFaktor / 50.0))
            l_intR = CInt(1.0 * l_intR * (p_dblFaktor / 50.0))
        ElseIf p_dblFaktor > 50 Then
            l_intB = CInt(1.0 * l_intB + (1.0 * (255 - l_intB)) * ((p_dblFaktor - 50) / 50.0))
            l_intG = CInt(1.0 * l_intG + (1.0 * (255 - l_intG)) * ((p_dblFaktor - 50) / 50.0))
            l_intR = CInt(1.0 * l_intR + (1.0 * (255 - l_intR)) * ((p_dblFaktor - 50) / 50.0))
        End If

        ' RGB takes its arguments in the reverse order of the names above, so each byte goes
        ' back to the position it was read from and the channel layout of p_lngColor is kept.
        RGB_Brighten = RGB(l_intB, l_intG, l_intR)

    End Function
    Public Function Round5Rp(ByRef p_dblBetrag As Double, Optional ByRef p_intHochRunter As Short = 0) As Double
        '------------------------------------------------------------------------------
        'Name   : Round5Rp
        'Zweck  : Rundet einen Wert auf 5Rp genau
        'History: 001  -  03.11.1998
        ' NB    : p_intHochRunter: 0: kaufmännisch
        '                       -1: nach unten
        '                       +1: nach oben
        'Change : 002  -  09.03.1999
        '------------------------------------------------------------------------------
        On Error Resume Next
        Dim l_lngVorkomm As Integer
        Dim l_curFac1 As Double

        '
        'Betrag in 5 Anteile teilen (und etwas abrunden, damit die Fehlerkorrektur auch sicher klappt)
        '
        l_lngVorkomm = CInt(p_dblBetrag * 20)
        l_curFac1 = l_lngVorkomm / 20

        '
        'Falls in der Nähe einer 0.00x aber nicht exakt, dann etwas korrigieren
        '
        If p_intHochRunter > 0 Then
            If p_dblBetrag - l_curFac1 > 0.005 Then l_curFac1 = l_curFac1 + 0.05 'Falls er 0.05 drauftun soll
        ElseIf p_intHochRunter < 0 Then
            If l_curFac1 - p_dblBetrag > 0.005 Then l_curFac1 = l_curFac1 - 0.05 'Evtl. unter Grenze korrigieren
        End If

        Round5Rp = l_curFac1

    End Function
    Public Function HasBirthday(ByRef p_dtmGeburtsdatum As Date, ByRef p_dtmDatum As Date) As Boolean
        '----------------------------------------------------------------------------
        'Name   : HasBirthday
        'Input  : Geburtstag und Datum der zu prüfen ist (zB. Heute)
        'Funktio: Vergleicht nur Tag und Monat beider Daten, nicht das Jahr.
        'History: 001  -  09.09.1998
        '----------------------------------------------------------------------------
        On Error Resume Next
        Dim l_dtmBoden As Date

        ' Only day and month of the birthday are moved into the year of p_dtmDatum. DateSerial
        ' rolls 29 February into 1 March in a non-leap year, so such a birthday matches 1
        ' March then. DateSerial yields midnight, so p_dtmDatum must carry no time of day to
        ' match.
        l_dtmBoden = DateSerial(Year(p_dtmDatum), Month(p_dtmGeburtsdatum), DateAndTime.Day(p_dtmGeburtsdatum))
        If l_dtmBoden = p_dtmDatum Then
            HasBirthday = True
        Else
            HasBirthday = False
        End If
    End Function
    Public Function GetBit(ByRef p_lng As Integer, ByRef p_intBitNr As Short) As Integer
        '-----------------------------------------------------------------------
        'Name   : GetBit
        'Funzion: Liest ein ausgewähltes Bit und gibt dessen Wert zurück (0/1)
        'History: 001  -  27.08.1999  - erstellt
        '-----------------------------------------------------------------------
        On Error Resume Next
        Dim l_intMaske As Integer

        l_intMaske = 1 << p_intBitNr
        GetBit = p_lng And l_intMaske
        ' Any set bit maps to 1, so the result is 0 or 1 whatever the bit position.
        If GetBit Then GetBit = 1 Else GetBit = 0
    End Function
    Public Function SetBit(ByRef p_lng As Integer, ByRef p_intBitNr As Short, ByRef p_intValue As Short) As Integer
        '-----------------------------------------------------------------------
        'Name   : SetBit
        'Funzion: Setzt eine ausgewähltes Bit und/oder löscht es.
        'Input  : p_lng     : der Wert. 
        '         p_intBitNr: die Bitposition (0 = rechts, 31 = links) die geänderd werden soll
        '         p_intValue: Der neue Wert: 0 = löschen, 1 = setzen
        'History: 001  -  27.08.1999 - erstellt
        '-----------------------------------------------------------------------
        On Error Resume Next
        Dim l_intMaske As Integer

        l_intMaske = 1 << p_intBitNr
        ' Clearing subtracts the mask only when the bit is set, so clearing an already clear
        ' bit leaves the value as it is. Any p_intValue other than 0 sets the bit.
        If p_intValue = 0 Then
            If p_lng And l_intMaske Then
                SetBit = p_lng - l_intMaske
            Else
                SetBit = p_lng
            End If
        Else
            SetBit = p_lng Or l_intMaske
        End If

    End Function
    Public Function SysDir() As String
        '----------------------------------------------------------------------------
        'Name   : SysDir
        'Output : String mit Systemverzeichniss
        'NB     : Dies ist ein String und kein Long Int!
        'History: 001  -  09.09.1998
        '----------------------------------------------------------------------------
        On Error Resume Next
        Dim l_intLen As Integer
        Dim l_strLen145 As String = New String(Chr(0), 145)

        ' The API returns the number of characters copied, which Left uses to cut off the
        ' unused Chr(0) padding. The trailing backslash lets callers append a file name
        ' directly, as WriteIniString does.
        l_intLen = GetSystemDirectory(l_strLen145, 145)
        l_strLen145 = Left(l_strLen145, l_intLen)
        If Right(l_strLen145, 1) <> "\" Then
            SysDir = l_strLen145 & "\"
        Else
            SysDir = l_strLen145
        End If
    End Function
    Public Function WinDir() As String
        '----------------------------------------------------------------------------
        'Name   : WinDir
        'Output : String mit Windowsverzeichniss
        'NB     : Dies ist ein String und kein Long Int!
        'History: 001  -  09.09.1998
        '----------------------------------------------------------------------------
        On Error Resume Next
        Dim l_intLen As Integer
        Dim l_strLen145 As String = New String(Chr(0), 145)

        ' Same length handling as SysDir. The trailing backslash is relied on when
        ' WriteIniString builds the INI path.
        l_intLen = GetWindowsDirectory(l_strLen145, 145)
        l_strLen145 = Left(l_strLen145, l_intLen)
        If Right(l_strLen145, 1) <> "\" Then
            WinDir = l_strLen145 & "\"
        Else
            WinDir = l_strLen145
        End If
    End Function
    Public Function WriteIni(ByRef p_strIniFile As String, ByRef p_strAbschnitt As String, ByRef p_strEintrag As String, ByRef p_strWert As String) As Short
        '------------------------------------------------------------------------
        'Name     : WriteIni
        '------------------------------------------------------------------------
        On Error Resume Next
        WriteIniString(p_strIniFile, p_strAbschnitt, p_strEintrag, p_strWert)
        ' The result is always 0, whatever the write returned.
        WriteIni = 0
    End Function
    Public Sub WriteIniString(ByRef p_strIniFile As String, ByRef p_strAbschnitt As String, ByRef p_strEintrag As String, ByRef p_strWert As String)
        '------------------------------------------------------------------------
        'Name     : WriteIniString
        'Input    : Siehe Help
        '           p_strIniFile = "": Verwende WIN.INI
        'NB       : Es wird in die WIN.INI geschrieben, falls p_strIniFile==""
        'History  : ud14.03.96
        ' 001  -  26.04.1996
        ' 002  -  29.09.1996  - Auf vollständigen Pfad testen
        ' 003  -  28.10.1996  - C-Kompatibilität hergestellt
        '------------------------------------------------------------------------
        On Error Resume Next
        Dim l_lngRe As Integer
        Dim l_strDatei As String
        Dim p_strWertchr0 As String

        p_strWertchr0 = p_strWert & Chr(0)
        l_strDatei = p_strIniFile
        ' A name without a backslash is taken as relative to the Windows folder, and an empty
        ' name writes to WIN.INI there. A name containing a backslash is used unchanged.
        If InStr(1, l_strDatei, "\") = 0 Then
            If Len(l_strDatei) = 0 Then
                l_strDatei = WinDir() & "WIN.INI"
            Else
                l_strDatei = WinDir() & l_strDatei
            End If
        End If
        l_lngRe = WritePrivateProfileString(p_strAbschnitt, p_strEintrag, p_strWertchr0, l_strDatei)
    End Sub
    Public Function GetHostName(ByRef p_strFilename As String) As String
        '------------------------------------------------------------------------
        'Name     : GetHostName
        'Funktion : Liest in einem String "//host/" den Teil "host" aus.
        '           Sucht ab... + am Ende auf "/"
        'History: 001  -  03.10.1996
        '------------------------------------------------------------------------
        On Error Resume Next
        Dim l_i As Integer

        ' For "//host/share" the text after "//" is "host/share", and everything before the
        ' next "/" is returned, giving "host".
        l_i = InStr(p_strFilename, "//")
        GetHostName = Mid(p_strFilename, l_i + 2)
        l_i = InStr(GetHostName, "/")
        GetHostName = Left(GetHostName, l_i - 1)
    End Function
    Public Sub AppendArrayByte(ByRef p_bytZiel() As Byte, ByRef p_bytQuelle() As Byte)
        '------------------------------------------------------------------------
        'Name     : AppendArrayByte
        'Funktion : Hängt den Byte-Array Quelle an Ziel
        'History: 001  -  22.10.1998
        '------------------------------------------------------------------------
        On Error Resume Next
        Dim i As Integer
        Dim l_lngAnz As Integer
        Dim l_lngF As Integer

        Err.Clear()
        ' An unallocated target makes UBound fail, and its upper bound is then taken as -1, as
        ' for an empty array. The source goes into the slots after the target's last byte.
        l_lngF = UBound(p_bytZiel)
        If Err.Number <> 0 Then
            l_lngF = -1
            Err.Clear()
        End If

        l_lngAnz = UBound(p_bytQuelle)
        ReDim Preserve p_bytZiel(l_lngF + l_lngAnz + 1)
        For i = 0 To UBound(p_bytQuelle)
            p_bytZiel(i + l_lngF + 1) = p_bytQuelle(i)
        Next i
    End Sub
    Public Sub FocusFull(ByRef p_ctl As TextBox)
        On Error Resume Next
        p_ctl.SelectAll()
    End Sub
End Module
