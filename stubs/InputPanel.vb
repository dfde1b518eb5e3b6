' Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the soft keyboard of the Pocket PC. Nothing
' is drawn: it keeps whether the panel is up and where it sits, 240 x 80 at the foot of the
' 268-pixel client area the forms are laid out for.
Imports System.ComponentModel
Imports System.Drawing

Namespace Microsoft.WindowsCE.Forms

    Public Class InputPanel
        Inherits Component

        Private mEnabled As Boolean
        Public Event EnabledChanged As EventHandler

        Public Property Enabled() As Boolean
            Get
                Return mEnabled
            End Get
            Set(ByVal value As Boolean)
                If value = mEnabled Then Exit Property
                mEnabled = value
                RaiseEvent EnabledChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property Bounds() As Rectangle
            Get
                Return New Rectangle(0, 188, 240, 80)
            End Get
        End Property
    End Class

End Namespace
