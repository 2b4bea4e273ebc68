Imports System.IO

Public Class StartTests

    <Fact>
    Public Sub Start_LoadsSettingsBesideTheExeAndFillsTheZoomList()
        WriteSettings(8123)
        ' Settings are read from the file beside the exe when the window loads; before any refresh
        ' the zoom stands at 0.4° and the player box holds its placeholder.
        Using frm As frmMain = ShowMain()
            Assert.Equal(SettingsFile, g_objSettings.Filename)
            Assert.Equal("8123", g_objSettings("serverport"))
            Assert.Equal("0.4°", frm.cboZoom.Text)
            Assert.Equal("(Unbekannt)", frm.cboPlayer.Text)
            Assert.Equal(New String() {"Liste", "Karte", "Einstellungen", "Info ..."}, _
                frm.TabControl1.TabPages.Cast(Of TabPage)().Select(Function(p) p.Text).ToArray())
            Assert.True(frm.ClientSize.Height >= frm.TabControl1.Height)
        End Using
    End Sub

    <Fact>
    Public Sub Start_WithoutSettingsFile_WritesTheTemplate()
        ' With no file, Init_Settings writes the template, which holds no servername, so that key
        ' reads as Nothing.
        File.Delete(SettingsFile)
        Init_Settings()
        Assert.Contains("<settings>", File.ReadAllText(SettingsFile))
        Assert.Null(g_objSettings("servername"))
    End Sub

End Class
