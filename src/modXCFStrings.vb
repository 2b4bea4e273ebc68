' Provides string helpers used across the program: checks for numeric and date text, word
' extraction and counting, name capitalization, placeholder and tag substitution, OEM/ANSI
' conversion through user32, and a tab-separated name=value list format. The functions keep no
' shared state, and none assigns to its parameters; each builds a new string or flag from its
' input. HTMLTokensMake and HTMLTokensRead form the escape pair that CollectionStrAddItem and
' CollectionItemFromStr rely on, so tabs and equals signs inside names or values cannot break the
' list. TrimNull finishes both code page conversions, and CapitalizeName does the work for DoCaps.
' Every function except DoCaps runs under On Error Resume Next, so a failing step is skipped
' rather than raised.
Option Strict Off
Option Explicit On

Module modXCFStrings

    ''' <summary>
    ''' Both API calls take the source and a destination buffer that the caller allocates; the
    ''' callers here size that buffer to the input length.
    ''' </summary>
    Private Declare Function OemToChar Lib "user32" Alias "OemToCharA" (ByVal lpszSrc As String, ByVal lpszDst As String) As Integer
    Private Declare Function CharToOem Lib "user32" Alias "CharToOemA" (ByVal lpszSrc As String, ByVal lpszDst As String) As Integer
    
    Public Function FormatCollection(ByRef p_strVorlage As String, ByRef p_objData As Collection, Optional ByRef p_strStartSign As String = "[", Optional ByRef p_strEndSign As String = "]") As String
        On Error Resume Next
        Dim intNr As Short
        Dim strText As String
        strText = p_strVorlage
        For intNr = 1 To p_objData.Count
        Next intNr
        Err.Clear()
        FormatCollection = strText
    End Function
    
    ''' <summary>
    ''' Accepts only the digits 0-9 with at most one period; a sign, comma, blank or other character
    ''' makes it False, and so does empty text.
    ''' </summary>
    Public Function CheckTextReal(ByRef p_strText As String) As Boolean
        On Error Resume Next
        Dim intNr As Integer
        Dim strZeichen As String
        Dim intAnzKomma As Integer
        If Len(p_strText) = 0 Then
            CheckTextReal = False
        Else
            intAnzKomma = 0
            CheckTextReal = True
            For intNr = 1 To Len(p_strText)
                strZeichen = Mid(p_strText, intNr, 1)
                If strZeichen = "." Then
                    intAnzKomma = intAnzKomma + 1
                ElseIf InStr("0123456789", strZeichen) < 1 Then
                    CheckTextReal = False
                End If
                ' The loop stops at the first bad character, but the period count is only checked
                ' after the loop, so "1.2.3" passes the loop and fails below.
                If Not CheckTextReal Then Exit For
            Next intNr
            If intAnzKomma > 1 Then
                CheckTextReal = False
            End If
        End If
    End Function
    
    ''' <summary>
    ''' Whitespace-only text is rejected up front; anything else is judged by IsDate under the
    ''' current culture.
    ''' </summary>
    Public Function CheckTextDate(ByRef p_strText As String) As Boolean
        On Error Resume Next
        If Len(Trim(p_strText)) = 0 Then
            CheckTextDate = False
        ElseIf IsDate(p_strText) Then
            CheckTextDate = True
        Else
            CheckTextDate = False
        End If
    End Function
    
    ''' <summary>
    ''' Keeps only the characters 0-9 in their order, so "+49 (0)12-3" gives "490123", and text
    ''' without digits gives an empty string.
    ''' </summary>
    Public Function strNurNumeric(ByRef p_strText As String) As String
        On Error Resume Next
        Dim intNr As Integer
        Dim strZeichen As String
        Dim strText As String
        strText = ""
        For intNr = 1 To Len(p_strText)
            strZeichen = Mid(p_strText, intNr, 1)
            If InStr("0123456789", strZeichen) > 0 Then
                strText = strText & strZeichen
            End If
        Next intNr
        strNurNumeric = strText
    End Function
    
    
    ''' <summary>
    ''' Both marker names are upper-cased and matched case-insensitively (compare mode 1), each at
    ''' its first occurrence. For "x&lt;!--head--&gt;ab&lt;!--/head--&gt;" and "Head", intBegin is
    ''' 2, the content starts at 2 + 11 = 13 and intEnd is 15, so Mid takes 2 characters, "ab". A
    ''' missing end marker, or one before the start marker, gives an empty string.
    ''' </summary>
    Public Function SectionGet(ByRef p_strText As String, ByRef p_strSection As String) As String
        '
        ' Ladet einen kompletten SECTION-Abschnitt zurück
        '
        On Error Resume Next
        Dim intBegin, intEnd As Integer
        Dim strStartTag, strEndTag As String
        strStartTag = "<!--" & UCase(p_strSection) & "-->"
        strEndTag = "<!--/" & UCase(p_strSection) & "-->"
        intBegin = InStr(1, p_strText, strStartTag, 1)
        intEnd = InStr(1, p_strText, strEndTag, 1)
        If intBegin > 0 And intEnd > 0 And intEnd > intBegin Then
            ' section we'll take
            SectionGet = Mid(p_strText, intBegin + Len(strStartTag), intEnd - (intBegin + Len(strStartTag)))
        Else
            ' not found
            SectionGet = ""
        End If
    End Function
    
    
    Public Function FirstWord(ByRef p_strText As String) As String
        On Error Resume Next
        Dim intBlank As Integer
        Dim strText As String
        strText = Trim(p_strText)
        ' Appending a blank makes InStr always find one, so one-word text yields the whole word;
        ' Left keeps that blank, which the final Trim$ removes.
        intBlank = InStr(strText & " ", " ")
        If intBlank < 1 Then intBlank = Len(strText)
        FirstWord = Trim$(Left(strText, intBlank))
    End Function
    
    ''' <summary>
    ''' Each pass counts one word and trims off everything up to the first blank, so runs of blanks
    ''' count as a single separator; only the space character separates words, not tabs. "  a  bc "
    ''' gives 2, and blank text gives 0.
    ''' </summary>
    Public Function WordCount(ByRef p_strText As String) As Integer
        On Error Resume Next
        Dim intBlank As Integer
        Dim strText As String
        Dim intCount As Integer
        strText = Trim(p_strText) & " "
        intBlank = InStr(strText, " ")
        intCount = 0
        Do While intBlank > 0 And Not Trim(strText) = ""
            intCount = intCount + 1
            strText = Trim(Mid(strText, intBlank + 1)) & " "
            intBlank = InStr(strText, " ")
        Loop
        WordCount = intCount
    End Function
    
    Public Function TrimNull(ByRef p_strText As String) As String
        ' returns a string, truncated at the first null character
        ' if found
        On Error Resume Next
        Dim intNull As Integer
        intNull = InStr(p_strText, Chr(0))
        If intNull > 0 Then
            TrimNull = Left(p_strText, intNull - 1)
        Else
            TrimNull = p_strText
        End If
    End Function
    
    ''' <summary>
    ''' Returns 0 when every blank-separated word of p_strText occurs in p_strWord and -1 at the
    ''' first word that does not; empty text returns 0. Both sides are upper-cased and the match is
    ''' a substring search, so "cat" is found in "Concatenate".
    ''' </summary>
    Public Function FindWords(ByRef p_strText As String, ByRef p_strWord As String) As Integer
        ' checks whether all words in the in p_strText string are
        ' contained inside p_strWord. Returns 0 (FALSE) if not.
        On Error Resume Next
        Dim intDelim As Integer
        Dim strText As String
        Dim strWord As String
        
        FindWords = 0
        strText = UCase(Trim(p_strText))
        strWord = UCase(Trim(p_strWord))
        Do While Len(strText) > 0
            ' intDelim is the current word's length: the blank position minus one, or the whole
            ' remainder when no blank is left (InStr gives 0, so intDelim is -1).
            intDelim = InStr(strText, " ") - 1
            If intDelim < 1 Then intDelim = Len(strText)
            If InStr(strWord, Left$(strText, intDelim)) < 1 Then
                FindWords = -1
                Exit Do
            End If
            strText = Trim(Mid(strText, (intDelim + 1)))
        Loop
    End Function
    
    ''' <summary>
    ''' Placeholders %1% to %5% are replaced in that order, so a higher placeholder inside an
    ''' earlier argument is replaced too; omitted arguments default to "" and remove their
    ''' placeholder. The result is a String held in an Object.
    ''' </summary>
    Public Function FormatStr(ByRef p_strText As String, ByRef p_strA1 As String, Optional ByRef p_strA2 As String = "", Optional ByRef p_strA3 As String = "", Optional ByRef p_strA4 As String = "", Optional ByRef p_strA5 As String = "") As Object
        On Error Resume Next
        Dim strText As String
        strText = p_strText
        strText = Replace(strText, "%1%", p_strA1)
        strText = Replace(strText, "%2%", p_strA2)
        strText = Replace(strText, "%3%", p_strA3)
        strText = Replace(strText, "%4%", p_strA4)
        strText = Replace(strText, "%5%", p_strA5)
        FormatStr = strText
    End Function
    
    ''' <summary>
    ''' The delimiter test runs on the character after case conversion, so "o'NEIL-smith jr." gives
    ''' "O'Neil-Smith Jr.".
    ''' </summary>
    Public Function CapitalizeName(ByRef p_strName As String) As String
        '
        ' Ersetzt die einzelnen Buchstaben mit Großschreibung
        '
        On Error Resume Next
        Dim blnCap As Boolean
        Dim intIdx As Integer
        Dim strChar As String
        Dim strText As String
        Dim strCapText As String
        strCapText = ""
        blnCap = True
        strText = Trim(p_strName)
        For intIdx = 1 To Len(strText)
            strChar = Mid(strText, intIdx, 1)
            If blnCap Then
                strChar = UCase(strChar)
            Else
                strChar = LCase(strChar)
            End If
            If InStr(" ,.'-", strChar) > 0 Then
                blnCap = True
            Else
                blnCap = False
            End If
            strCapText = strCapText & strChar
        Next intIdx
        CapitalizeName = strCapText
    End Function
    
    Public Function DoCaps(ByRef p_strText As String) As String
        ' returns a string converted to proper capitalization
        Dim strName As String
        Dim intOffset As Integer
        Dim strRetVal As String
        ' Unlike the other functions here, DoCaps has no error trap, so an error raised in this
        ' call reaches the caller.
        strName = CapitalizeName(p_strText)
        
        DoCaps = strName
    End Function
    
    Public Function ConvertOEMToAnsi(ByRef p_strText As String) As String
        On Error Resume Next
        Dim lngX As Integer
        Dim strDst As String
        
        ' The destination is a buffer of blanks as long as the input; TrimNull then cuts the
        ' result at the first null character, if there is one.
        strDst = StrDup(Len(p_strText), " ")
        lngX = OemToChar(p_strText, strDst)
        ConvertOEMToAnsi = TrimNull(strDst)
    End Function
    
    ''' <summary>
    ''' Uses the same buffer scheme as ConvertOEMToAnsi, through CharToOemA.
    ''' </summary>
    Public Function ConvertAnsiToOem(ByRef p_strText As String) As String
        On Error Resume Next
        Dim lngX As Integer
        Dim strDst As String
        
        strDst = StrDup(Len(p_strText), " ")
        lngX = CharToOem(p_strText, strDst)
        ConvertAnsiToOem = TrimNull(strDst)
    End Function
    
    ''' <summary>
    ''' DBNull gives "", and text longer than p_intLength is cut to that many characters (length 3
    ''' turns "abcdef" into "abc"); anything else is returned converted to String.
    ''' </summary>
    Public Function dbTrimLen(ByRef p_vntValue As Object, ByRef p_intLength As Integer) As String
        ' returns a string, trimmed to p_intLength length
        
        On Error Resume Next
        
        Dim strValue As String
        If IsDBNull(p_vntValue) Then
            dbTrimLen = ""
        ElseIf Len(p_vntValue) > p_intLength Then
            dbTrimLen = Left(p_vntValue, p_intLength)
        Else
            dbTrimLen = p_vntValue
        End If
        Err.Clear()
    End Function
    
    ''' <summary>
    ''' Walks the words the same way WordCount does and stops at the 1-based number p_intWordNr;
    ''' zero, negative or past-the-end numbers return "". For "a  bc d" and 2 the result is "bc",
    ''' because trimming after each cut skips the double blank.
    ''' </summary>
    Public Function WordGet(ByRef p_strText As String, ByRef p_intWordNr As Short) As String
        ' Returns the given Word of the Text String
        On Error Resume Next
        Dim intBlank As Integer
        Dim strText As String
        Dim intCount As Integer
        Dim strResult As String
        strText = Trim(p_strText) & " "
        intBlank = InStr(strText, " ")
        intCount = 0
        strResult = ""
        Do While intBlank > 0 And Not Trim(strText) = ""
            intCount = intCount + 1
            If intCount = p_intWordNr Then
                strResult = Left(strText, intBlank - 1)
                Exit Do
            End If
            strText = Trim(Mid(strText, intBlank + 1)) & " "
            intBlank = InStr(strText, " ")
        Loop
        WordGet = strResult
    End Function
    
    Public Function strGetReal(ByRef p_str As Object) As Double
        On Error Resume Next
        Dim intPos_iE As Integer
        Dim intPos_iP As Integer
        Dim dblBefore As Double
        Dim intAfter As Integer
        Dim strPluszahl As String
        Dim strTausender As String
        Dim strPoint_iE As String
        Dim strPoint_L As String
        Dim dblWert As Double
        Dim strZahl As String
        strZahl = p_str
        ' Formatting 1000 with "#,###.0" shows the current culture's separators: in "1,000.0"
        ' character 2 is the thousands separator and character 6 the decimal one, and in "1.000,0"
        ' the reverse. strPoint_L is whichever of period and comma is not the decimal separator.
        strPluszahl = Format(1000.0#, "#,###.0")
        strTausender = Mid(strPluszahl, 2, 1)
        strPoint_iE = Mid(strPluszahl, 6, 1)
        If strPoint_iE = "." Then
            strPoint_L = ","
        Else
            strPoint_L = "."
        End If
        intPos_iE = InStr(strZahl, strTausender)
        ' All thousands separators are removed first, so under en-US "1,234.5" becomes "1234.5"
        ' before the split at the decimal sign.
        Do While intPos_iE > 0
            strZahl = Left$(strZahl, intPos_iE - 1) & Mid(strZahl, intPos_iE + 1)
            intPos_iE = InStr(strZahl, strTausender)
        Loop
        intPos_iE = InStr(strZahl, strPoint_iE)
        If intPos_iE > 0 Then
            dblBefore = Left$(strZahl, intPos_iE - 1)
            strZahl = Mid(strZahl, intPos_iE + 1)
        Else
            intPos_iE = InStr(strZahl, strPoint_L)
            If intPos_iE > 0 Then
                dblBefore = Left$(strZahl, intPos_iE - 1)
                strZahl = Mid(strZahl, intPos_iE + 1)
            Else
                dblBefore = strZahl
                strZahl = ""
            End If
        End If
        dblWert = CDbl(dblBefore)
        intAfter = Len(strZahl)
        ' The sign comes from the input, not from dblBefore, because "-0.5" has the integer part
        ' "-0", which converts to 0; testing the input still gives 0 - 5 / 10 = -0.5.
        If intAfter > 0 Then
            ' The fraction is the digits after the sign divided by ten to their count, e.g. "3.25"
            ' gives 3 + 25 / 100 = 3.25. It takes the number's sign, so "-1.5" gives -1 - 0.5.
            If Left(Trim(p_str), 1) = "-" Then
                dblWert = dblWert - CDbl(strZahl) / 10 ^ intAfter
            Else
                dblWert = dblWert + CDbl(strZahl) / 10 ^ intAfter
            End If
        End If
        strGetReal = dblWert
        Err.Clear()
    End Function
    
    ''' <summary>
    ''' "name_2_x" gives "name"; text without an underscore is returned whole.
    ''' </summary>
    Public Function ClipUL(ByRef p_strText As String) As String
        ' Clips the underline
        On Error Resume Next
        Dim intOffset As Integer
        intOffset = InStr(p_strText, "_")
        If intOffset > 0 Then
            ClipUL = Left(p_strText, intOffset - 1)
        Else
            ClipUL = p_strText
        End If
    End Function
    
    ''' <summary>
    ''' Removes the first &lt;tag&gt;...&lt;/tag&gt; block, matched case-sensitively, then appends
    ''' the new block at the end of the text, so the tag moves to the end. Empty content only
    ''' removes the block. Without a closing tag nothing is removed.
    ''' </summary>
    Public Function TagSet(ByRef p_strText As String, ByRef p_strTag As String, ByRef p_strInhalt As String) As String
        On Error Resume Next
        Dim nStart As Integer
        Dim nEnd As Integer
        Dim strText As String
        strText = p_strText
        nStart = InStr(strText, "<" & p_strTag & ">")
        If Not nStart = 0 Then
            nEnd = InStr(nStart, strText, "</" & p_strTag & ">")
            If Not nEnd = 0 Then
                ' The closing tag is the tag name plus the three characters of "</" and ">", so
                ' for tag "ab" it is 5 long and the text resumes right after it.
                strText = Left(strText, nStart - 1) & Mid(strText, nEnd + Len(p_strTag) + 3)
            End If
        End If
        If p_strInhalt = "" Then
        Else
            strText = strText & "<" & p_strTag & ">"
            strText = strText & p_strInhalt
            strText = strText & "</" & p_strTag & ">"
        End If
        TagSet = strText
    End Function
    
    ''' <summary>
    ''' Replaces each &lt;tag&gt;...&lt;/tag&gt; block, tags included, with p_strInhalt, matched
    ''' case-insensitively, restarting each search at position 1; the &lt;tag/&gt; and &lt;tag /&gt;
    ''' forms are replaced too, so "x&lt;b&gt;old&lt;/b&gt;y&lt;b/&gt;" with "b" and "N" gives
    ''' "xNyN".
    ''' </summary>
    Public Function TagReplace(ByRef p_strText As String, ByRef p_strTag As String, ByRef p_strInhalt As String) As String
        On Error Resume Next
        Dim nStart As Integer
        Dim nEnd As Integer
        Dim strText As String
        strText = p_strText
        nStart = InStr(1, strText, "<" & p_strTag & ">", 1)
        Do While Not nStart = 0
            nEnd = InStr(nStart, strText, "</" & p_strTag & ">", 1)
            If Not nEnd = 0 Then
                strText = Left(strText, nStart - 1) & p_strInhalt & Mid(strText, nEnd + Len(p_strTag) + 3)
            Else
                ' No closing tag follows, so none follows any later opening tag either.
                Exit Do
            End If
            nStart = InStr(1, strText, "<" & p_strTag & ">", 1)
        Loop
        strText = Replace(strText, "<" & p_strTag & "/>", p_strInhalt, , , 1)
        strText = Replace(strText, "<" & p_strTag & " />", p_strInhalt, , , 1)
        TagReplace = strText
    End Function
    
    Public Function TagReplaceCollection(ByRef p_strText As String, ByRef p_objData As Collection) As String
        On Error Resume Next
        Dim intNr As Integer
        Dim strText As String
        strText = p_strText
        For intNr = 1 To p_objData.Count
        Next intNr
        Err.Clear()
        TagReplaceCollection = strText
    End Function
    
    Public Function TagGet(ByRef p_strText As String, ByRef p_strTag As String) As String
        On Error Resume Next
        Dim nStart As Integer
        Dim nEnd As Integer
        TagGet = ""
        nStart = InStr(p_strText, "<" & p_strTag & ">")
        If Not nStart = 0 Then
            nEnd = InStr(nStart, p_strText, "</" & p_strTag & ">")
            If Not nEnd = 0 Then
                ' For "<a>hi</a>" the content starts at 1 + 1 + 2 = 4 and ends before nEnd 6,
                ' giving "hi".
                TagGet = Mid(p_strText, nStart + Len(p_strTag) + 2, nEnd - (nStart + Len(p_strTag) + 2))
            End If
        End If
    End Function
    
    
    ''' <summary>
    ''' A lone LF is left unchanged. The ampersand is escaped first so the tokens added later keep
    ''' their own ampersands, and CR+LF goes before CR so the pair becomes a single &amp;crlf;
    ''' token.
    ''' </summary>
    Public Function HTMLTokensMake(ByRef p_strInput As String) As String
        On Error Resume Next
        Dim strText As String
        strText = p_strInput
        strText = Replace(strText, "&", Chr(1))
        strText = Replace(strText, Chr(1), "&amp;")
        strText = Replace(strText, "=", "&eq;")
        strText = Replace(strText, """", "&quote;")
        strText = Replace(strText, Chr(9), "&tab;")
        strText = Replace(strText, Chr(13) & Chr(10), "&crlf;")
        strText = Replace(strText, Chr(13), "&cr;")
        HTMLTokensMake = strText
    End Function
    
    Public Function HTMLTokensRead(ByRef p_strInput As String) As String
        On Error Resume Next
        Dim strText As String
        strText = p_strInput
        strText = Replace(strText, "&cr;", Chr(13))
        strText = Replace(strText, "&crlf;", Chr(13) & Chr(10))
        strText = Replace(strText, "&tab;", Chr(9))
        strText = Replace(strText, "&quote;", """")
        strText = Replace(strText, "&eq;", "=")
        ' &amp; is decoded last, so a literal "&eq;" that was encoded as "&amp;eq;" comes back as
        ' "&eq;" rather than "=".
        strText = Replace(strText, "&amp;", "&")
        HTMLTokensRead = strText
    End Function
    
    Public Function CollectionItemFromStr(ByRef p_strColStr As String, ByRef p_strItemName As String) As String
        ' nimmt einen Collection-String und gibt p_objCol(p_strItemName) zurueck
        On Error Resume Next
        Dim nStart As Integer
        Dim nEnd As Integer
        Dim strItem As String
        Dim strTab As String
        Dim strText As String
        strText = ""
        strTab = Chr(9)
        strItem = strTab & HTMLTokensMake(p_strItemName) & "="
        ' The prepended tab lets the first item match "<tab>name=" as well; nStart then equals the
        ' name's position in p_strColStr. The match is exact and case-sensitive, and the first
        ' item with that name wins.
        nStart = InStr(strTab & p_strColStr, strItem)
        If Not nStart = 0 Then
            nEnd = InStr(nStart + 2, strTab & p_strColStr & strTab, strTab)
            If Not nEnd = 0 Then
                ' For "<tab>a=1<tab>b=22" and name "b", nStart is 6 and nEnd is 11 (found with a
                ' trailing tab added), so Mid(p_strColStr, 8, 2) gives "22".
                strText = Mid(p_strColStr, nStart + Len(strItem) - 1, nEnd - (nStart + Len(strItem)))
                strText = HTMLTokensRead(strText)
            End If
        End If
        CollectionItemFromStr = strText
    End Function
    
    Public Function CollectionStrAddItem(ByRef p_strColStr As String, ByRef p_strItemName As String, ByRef p_strInhalt As String) As String
        ' haengt einen Collectionitem an einen Collectionstring dran
        On Error Resume Next
        Dim strText As String
        Dim strTab As String
        strText = p_strColStr
        strTab = Chr(9)
        ' Every item, the first included, starts with a tab; an item with an existing name is
        ' appended again rather than replaced.
        strText = strText & strTab & HTMLTokensMake(p_strItemName) & "=" & HTMLTokensMake(p_strInhalt)
        CollectionStrAddItem = strText
    End Function
End Module
