' Builds an FSHost_XML client from the server name, port, proxy URL and proxy flag ("1" means on)
' in the shared settings, and calls XML_Get on it before returning it.
Option Explicit On

Module mod_FSHOST


    Public Function FSHOST_GetObj() As FSHost_XML
        Dim objReturn As New FSHost_XML

        objReturn.ServerURL = g_objSettings("servername")
        objReturn.ServerPort = CInt(g_objSettings("serverport"))
        objReturn.ProxyURL = g_objSettings("proxyurl")
        objReturn.UseProxy = (g_objSettings("useproxy") = "1")

        objReturn.XML_Get()

        Return objReturn

    End Function

End Module
