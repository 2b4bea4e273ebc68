' Holds the program-wide state: version constants, the settings object shared by all modules, the
' item-type enum and the map-item structure used by the item lists. Init_Settings creates that
' object and loads it from its file, and it must run before anything reads g_objSettings.
' Settings_Show and Settings_Save copy the server name and the background flag between the main
' form and the settings.
Option Strict Off
Option Explicit On
Module mod_Globals

    Public Const VERSION_NR As String = "0.10"
    Public Const VERSION_DATE As String = "28.12.2004"

    Public g_objSettings As clsXCFSConfigurationSettings

    Public Enum UEType
        AIRPORT = 1
        player = 2
        TRACK = 3
    End Enum

    Public Structure MAPITEM_TYPE
        Dim DatumZeit As Date
        Dim Latitude As Double
        Dim Longitude As Double
        Dim ItemName As String
        Dim ItemType As UEType
        Dim Heading As Double
        Dim Altitude As Double
        Dim Speed As Double
        Dim Naehe As String
        Dim Aircraft As String
        Dim Status As String
    End Structure

#Region "Settings"

    Public Sub Init_Settings()

        g_objSettings = New clsXCFSConfigurationSettings
        g_objSettings.FileRead()

    End Sub

    Public Sub Settings_Show(ByRef p_frm As frmMain)

        p_frm.txtServer.Text = g_objSettings.Item("servername")
        p_frm.ckSetBack.Checked = (g_objSettings.Item("showbackgrounds") = "1")

    End Sub
    Public Sub Settings_Save(ByRef p_frm As frmMain)

        g_objSettings.Item("servername") = p_frm.txtServer.Text
        ' The check box is stored as "1" or "0", which is the value Settings_Show tests for.
        g_objSettings.Item("showbackgrounds") = IIf(p_frm.ckSetBack.Checked, "1", "0")

        g_objSettings.FileWrite()

    End Sub

#End Region

#Region "Info"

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

    Public Sub Info_Show(ByRef p_frm As frmMain)

        p_frm.lblProg.Text = "CE_FSHost_Watch v" & VERSION_NR & " / " & VERSION_DATE
        p_frm.lblCopy.Text = "© 2004 Max Muster, Switzerland" & vbNewLine & _
            "All rights reserved - no warranties."
        ' No ErrInfo is passed, so an unreadable readme simply leaves the box without text.
        p_frm.txtReadme.Text = Read_Text_File(GetAppPath() & "readme.txt")

    End Sub

#End Region

End Module
