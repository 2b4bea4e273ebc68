Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

' The program's windows and module state are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Writes the program's settings and status files beside the exe, starts the FSHost stand-in and
''' shows the main window.
''' </summary>
Module TestHost

    Public ReadOnly AppDir As String = GetAppPath()
    Public ReadOnly SettingsFile As String = AppDir & "CEFSHostWatch.exe.settings.xml"

    Public Sub WriteSettings(ByVal port As Integer, Optional ByVal showBackgrounds As String = "1")
        File.WriteAllText(SettingsFile, "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & _
            "<configuration><settings>" & _
            "<add key=""servername"" value=""localhost"" />" & _
            "<add key=""serverport"" value=""" & port & """ />" & _
            "<add key=""useproxy"" value=""0"" />" & _
            "<add key=""proxyurl"" value="""" />" & _
            "<add key=""showbackgrounds"" value=""" & showBackgrounds & """ />" & _
            "</settings></configuration>")
    End Sub

    Public Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    ''' <summary>One Player element, in the units and degree text an FSHost server sends.</summary>
    Public Function PilotXml(ByVal name As String, ByVal latitude As String, ByVal longitude As String, _
                             Optional ByVal heading As Integer = 270, Optional ByVal speed As Integer = 120) As String
        Return "<Player><Name>" & name & "</Name><Aircraft>Cessna 172</Aircraft>" & _
            "<NearAirport>LSZH</NearAirport><NearDistance>2.1 nm</NearDistance>" & _
            "<Altitude>3500'</Altitude><Heading>" & heading & "&amp;#176;</Heading>" & _
            "<Speed>" & speed & " kts</Speed>" & _
            "<Latitude>" & latitude.Replace("°", "&amp;#176;") & "</Latitude>" & _
            "<Longitude>" & longitude.Replace("°", "&amp;#176;") & "</Longitude></Player>"
    End Function

    Public Function StatusXml(ByVal observers As Integer, ByVal ParamArray pilots() As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><FSHost>" & _
            "<ServerName>Test Session</ServerName><ServerRunTime>01:00:00</ServerRunTime>" & _
            "<SessionName>Alps</SessionName><CurrentPilots>" & pilots.Length & "</CurrentPilots>" & _
            "<MaxPilots>16</MaxPilots><CurrentObservers>" & observers & "</CurrentObservers>" & _
            "<MaxObservers>4</MaxObservers><Weather>LSZH 24008KT CAVOK</Weather>" & _
            "<Players>" & String.Join("", pilots) & "</Players></FSHost>"
    End Function

    ''' <summary>
    ''' Writes the status file, starts the stand-in serving it on a free port, writes the settings
    ''' that point the program at it and returns the status file's path.
    ''' </summary>
    Public Function ServeStatus(ByVal statusXml As String, Optional ByVal showBackgrounds As String = "1") As String
        Dim statusFile As String = Path.GetTempFileName()
        File.WriteAllText(statusFile, statusXml)
        Dim port As Integer = FreePort()
        Dim server As New Thread(Sub() AppDomain.CurrentDomain.ExecuteAssembly( _
            AppDir & "FSHostServer.exe", New String() {CStr(port), statusFile}))
        server.IsBackground = True
        server.Start()
        For tries As Integer = 1 To 100
            Try
                Using probe As New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Thread.Sleep(50)
            End Try
        Next
        WriteSettings(port, showBackgrounds)
        Return statusFile
    End Function

    ''' <summary>Shows the main window as the program starts it: its Load reads the settings.</summary>
    Public Function ShowMain() As frmMain
        Dim frm As New frmMain
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

End Module
