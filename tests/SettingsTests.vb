Imports System.IO
Imports System.Xml

''' <summary>Einstellungen, Info ... and the airport list.</summary>
Public Class SettingsTests

    ''' <summary>
    ''' Each add element of the saved file as key=value, in document order, so both place and value
    ''' are checked.
    ''' </summary>
    Private Function SavedSettings() As String()
        Dim doc As New XmlDocument
        doc.Load(SettingsFile)
        Return doc.GetElementsByTagName("add").Cast(Of XmlElement)() _
            .Select(Function(e) e.GetAttribute("key") & "=" & e.GetAttribute("value")).ToArray()
    End Function

    <Fact>
    Public Sub Speichern_ReplacesKeysInPlaceAndAppendsNewOnes()
        ' Without a showbackgrounds key the box starts unchecked; the first save appends the key
        ' after the existing ones, the second changes it in place.
        File.WriteAllText(SettingsFile, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><settings>" & _
            "<add key=""servername"" value=""fshost.local"" /><add key=""serverport"" value=""8080"" />" & _
            "</settings></configuration>")
        Using frm As frmMain = ShowMain()
            frm.TabControl1.SelectedIndex = 2
            Assert.Equal("fshost.local", frm.txtServer.Text)
            Assert.False(frm.ckSetBack.Checked)

            frm.ckSetBack.Checked = True
            frm.btnSettingsSave.PerformClick()
            Assert.Equal({"servername=fshost.local", "serverport=8080", "showbackgrounds=1"}, SavedSettings())

            frm.ckSetBack.Checked = False
            frm.btnSettingsSave.PerformClick()
            Assert.Equal({"servername=fshost.local", "serverport=8080", "showbackgrounds=0"}, SavedSettings())
        End Using

        ' Read again from the file after the window is gone, the saved value comes back as the
        ' string "0".
        Init_Settings()
        Assert.Equal("0", g_objSettings("showbackgrounds"))
        Assert.Equal("8080", g_objSettings("serverport"))
    End Sub

    <Fact>
    Public Sub Info_ShowsVersionAndTheReadme()
        WriteSettings(8080)
        Using frm As frmMain = ShowMain()
            frm.TabControl1.SelectedIndex = 3

            Assert.Equal("CE_FSHost_Watch v0.10 / 28.12.2004", frm.lblProg.Text)
            ' The readme beside the exe is shown word for word.
            Assert.Equal(File.ReadAllText(AppDir & "readme.txt"), frm.txtReadme.Text)
            Assert.Contains("showbackgrounds", frm.txtReadme.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AirportRead_LoadsEachLineAndFindsByNameInAnyCase()
        ' Lines are split on CRLF with blank ones dropped; lines starting with # are not airports.
        Dim lines() As String = File.ReadAllText(AppDir & "airports.txt").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

        Airport_Read()

        ' UBound equal to the count means the array holds one element more than the airports.
        Assert.Equal(lines.Count(Function(l) Not l.StartsWith("#")), UBound(g_arrAirports))
        ' The lookup ignores case; an unknown name gives an empty AIRPORT_TYPE, with no name and
        ' latitude 0.
        Dim zurich As AIRPORT_TYPE = Airport_Item("zURICH")
        Assert.Equal("Zurich", zurich.ItemName)
        Assert.Equal(47.4647, zurich.Latitude)
        Assert.Equal(8.5492, zurich.Longitude)
        Dim unknown As AIRPORT_TYPE = Airport_Item("Atlantis")
        Assert.Null(unknown.ItemName)
        Assert.Equal(0.0, unknown.Latitude)
    End Sub

End Class
