' Stand-in for OpenNETCF.Windows.Forms.ButtonEx: a desktop Button whose ImageAlign takes
' OpenNETCF.Drawing.ContentAlignment.
Namespace OpenNETCF.Windows.Forms

    Public Class ButtonEx
        Inherits System.Windows.Forms.Button

        Public Shadows WriteOnly Property ImageAlign() As OpenNETCF.Drawing.ContentAlignment
            Set(ByVal Value As OpenNETCF.Drawing.ContentAlignment)
                MyBase.ImageAlign = CType(Value, System.Drawing.ContentAlignment)
            End Set
        End Property

    End Class

End Namespace
