' Stand-in for OpenNETCF.Drawing.ContentAlignment: only the values CE-FSHost-Watch uses, numbered
' as System.Drawing.ContentAlignment so that ButtonEx can hand them on.
Namespace OpenNETCF.Drawing

    Public Enum ContentAlignment
        MiddleLeft = 16
        MiddleCenter = 32
    End Enum

End Namespace
