' Stand-in for the Windows CE soft input panel (Microsoft.WindowsCE.Forms.InputPanel): no keyboard
' is drawn; while Enabled it takes Bounds.Height pixels at the bottom of the screen.
Namespace Microsoft.WindowsCE.Forms

    Public Class InputPanel
        Inherits System.ComponentModel.Component

        Public Event EnabledChanged As EventHandler

        Private m_bEnabled As Boolean = False

        Public Property Enabled() As Boolean
            Get
                Return m_bEnabled
            End Get
            Set(ByVal Value As Boolean)
                If m_bEnabled <> Value Then
                    m_bEnabled = Value
                    RaiseEvent EnabledChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        ' The panel's rectangle when shown: 80 pixels high across the bottom of the screen.
        Public ReadOnly Property Bounds() As System.Drawing.Rectangle
            Get
                Dim oArea As System.Drawing.Rectangle = System.Windows.Forms.Screen.PrimaryScreen.Bounds
                Return New System.Drawing.Rectangle(0, oArea.Height - 80, oArea.Width, 80)
            End Get
        End Property

    End Class

End Namespace
