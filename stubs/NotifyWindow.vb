' Stand-in for the toast window the messenger pops up for a new message (outside code that no
' package serves). A borderless window at the bottom right of the screen shows the title, the
' subject and the text, closes itself after WaitTime ms (not while KeepOnScreen, nor while the
' mouse is over it with WaitOnMouseOver), and a click on the title or on the text raises
' TitleClicked or TextClicked and closes it.
Imports System.Drawing.Drawing2D

Public Class NotifyWindow
    Inherits System.Windows.Forms.Form

    Public Enum BackgroundStyles
        ForwardDiagonalGradient
    End Enum

    Public KeepOnScreen As Boolean
    Public LvTag As Object
    Public Title As String = ""
    Public Subject As String = ""
    Public BackgroundStyle As BackgroundStyles
    Public GradientColor As Color = Color.White
    Public TextColor As Color = Color.Black
    Public TitleColor As Color = Color.Black
    Public PressedColor As Color = Color.Red
    Public TitleFont As Font = Control.DefaultFont
    Public WaitOnMouseOver As Boolean
    Public StringFormat As New StringFormat
    Public WaitTime As Integer = 11000

    Public Event TitleClicked As EventHandler
    Public Event TextClicked As EventHandler

    Private WithEvents CloseTimer As New Timer
    ' 0 nothing, 1 the title, 2 the text is pressed
    Private Pressed As Integer

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.StartPosition = FormStartPosition.Manual
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Public Sub SetDimensions(ByVal width As Integer, ByVal height As Integer)
        Me.Size = New Size(width, height)
    End Sub

    Public Sub Notify()
        Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
        Me.Location = New Point(area.Right - Me.Width, area.Bottom - Me.Height)
        Me.Show()
        If Not KeepOnScreen Then
            CloseTimer.Interval = WaitTime
            CloseTimer.Start()
        End If
    End Sub

    Private Sub CloseTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles CloseTimer.Tick
        If WaitOnMouseOver AndAlso Me.Bounds.Contains(Cursor.Position) Then Return
        CloseTimer.Stop()
        Me.Close()
    End Sub

    Private ReadOnly Property TitleRect As Rectangle
        Get
            Return New Rectangle(4, 4, Me.Width - 8, TitleFont.Height * 2 + 4)
        End Get
    End Property

    Private ReadOnly Property TextRect As Rectangle
        Get
            Return New Rectangle(4, TitleRect.Bottom + 4, Me.Width - 8, Me.Height - TitleRect.Bottom - 8)
        End Get
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Using b As New LinearGradientBrush(Me.ClientRectangle, Me.BackColor, GradientColor, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, Me.ClientRectangle)
        End Using
        e.Graphics.DrawRectangle(Pens.Gray, 0, 0, Me.Width - 1, Me.Height - 1)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Using tb As New SolidBrush(If(Pressed = 1, PressedColor, TitleColor)), xb As New SolidBrush(If(Pressed = 2, PressedColor, TextColor))
            e.Graphics.DrawString(Title & ControlChars.CrLf & Subject, TitleFont, tb, TitleRect, StringFormat)
            e.Graphics.DrawString(Me.Text, Me.Font, xb, TextRect, StringFormat)
        End Using
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Pressed = If(TitleRect.Contains(e.Location), 1, If(TextRect.Contains(e.Location), 2, 0))
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        Dim part As Integer = Pressed
        Pressed = 0
        If part = 1 Then RaiseEvent TitleClicked(Me, EventArgs.Empty)
        If part = 2 Then RaiseEvent TextClicked(Me, EventArgs.Empty)
        If part <> 0 Then Me.Close()
    End Sub
End Class
