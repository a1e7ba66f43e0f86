' Stand-in for the Pocket PC soft input panel (the device's on-screen keyboard in
' Microsoft.WindowsCE.Forms.dll). It only keeps the Enabled flag; nothing is shown.

Namespace Microsoft.WindowsCE.Forms

    Public Class InputPanel

        Private _enabled As Boolean

        Public Property Enabled() As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal Value As Boolean)
                _enabled = Value
            End Set
        End Property

    End Class

End Namespace
