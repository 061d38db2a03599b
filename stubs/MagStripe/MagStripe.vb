' Stand-in for the card-reader component (MagStripe.MagStripe): while enabled it reports its status,
' then one read for each line of magstripe.txt in the device folder (a line added later is a new
' swipe). Events are raised from a Windows Forms timer, so on the thread that created the component.
Imports System.IO

Namespace MagStripe

    Public Class ReservedChar
        Public format As Char
        Public sr_ascii As Char
        Public sr_bits As Char
    End Class

    Public Class MagStripeParams
        Public ReservedChar1 As New ReservedChar
        Public ReservedChar2 As New ReservedChar
        Public ReservedChar3 As New ReservedChar
        Public ReservedChar4 As New ReservedChar
        Public ReservedChar5 As New ReservedChar
        Public ReservedChar6 As New ReservedChar
    End Class

    Public Class MagStripe
        Inherits System.ComponentModel.Component

        Public Event OnRead(ByVal sender As Object, ByVal readerData As Global.Symbol.MagStripe.CreditCardReaderData)
        Public Event OnStatus(ByVal sender As Object, ByVal magStripeStatus As Global.Symbol.MagStripe.MagStripeStatus)

        Public DeviceName As String
        Private ReadOnly m_oParams As New MagStripeParams
        Private ReadOnly m_oTimer As New System.Windows.Forms.Timer With {.Interval = 200}
        Private m_bStatusSent As Boolean
        Private m_iLinesRead As Integer

        Public Sub New()
            AddHandler m_oTimer.Tick, AddressOf Poll
        End Sub

        Public ReadOnly Property MagStripeParams() As MagStripeParams
            Get
                Return m_oParams
            End Get
        End Property

        ' Enabling starts a new session: status first, then every line of the file.
        Public Property EnableMagstripe() As Boolean
            Get
                Return m_oTimer.Enabled
            End Get
            Set(ByVal Value As Boolean)
                If Value = m_oTimer.Enabled Then Return
                m_bStatusSent = False
                m_iLinesRead = 0
                m_oTimer.Enabled = Value
            End Set
        End Property

        Private Sub Poll(ByVal sender As Object, ByVal e As EventArgs)
            If Not m_bStatusSent Then
                m_bStatusSent = True
                RaiseEvent OnStatus(Me, New Global.Symbol.MagStripe.MagStripeStatus With {.Text = "Ready: swipe a card"})
            End If
            Dim sFile As String = DeviceFolder.PathOf("magstripe.txt")
            If Not File.Exists(sFile) Then Return
            Dim sLines() As String
            Try
                sLines = File.ReadAllLines(sFile)
            Catch ex As IOException
                Return ' being written: read it on the next tick
            End Try
            While m_iLinesRead < sLines.Length AndAlso m_oTimer.Enabled
                m_iLinesRead += 1
                RaiseEvent OnRead(Me, New Global.Symbol.MagStripe.CreditCardReaderData With {.Text = sLines(m_iLinesRead - 1)})
            End While
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_oTimer.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
