' Stand-in for OpenNETCF.Windows.Forms.HTMLViewer. The HTML renderer is not rebuilt: this is a
' plain read-only, multi-line, scrolling text box that shows the text Source is set to.
Namespace OpenNETCF.Windows.Forms

    Public Class HTMLViewer
        Inherits System.Windows.Forms.TextBox

        Private m_strSource As String = ""

        Public Url As String = ""
        Public EnableClearType As Boolean

        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        End Sub

        Public Property Source() As String
            Get
                Return m_strSource
            End Get
            Set(ByVal Value As String)
                m_strSource = Value
                Text = Value
            End Set
        End Property

    End Class

End Namespace
