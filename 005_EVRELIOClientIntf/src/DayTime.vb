' Shows a 7-by-24 grid of 16-pixel labels, one per cell of the ItemTime byte array, and lets the
' user flip each cell between 0 (lime) and 1 (light gray) until an idle countdown closes the form.
' Timer2 drives setup and the countdown. Its first tick builds the grid with tsarray, and each
' tick shows and decrements timeout, which mouse events and Timer1 reset to 99. A click toggles
' one cell in MouseUp and arms mhover as an anchor. A following MouseHover over another label then
' toggles the rest of the rectangle between the two cells, unless Timer1 has cleared that state
' first.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Public Class DayTime
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds 169 bytes, but only indices 0 to 167 are used, where index = row * 24 + column. The
    ''' constructor replaces it with the caller's array, so toggles here change that same array.
    ''' </summary>
    Public ItemTime(168) As Byte
    Public nDescr As String
    Dim initialize As Integer = 0
    ''' <summary>
    ''' Seconds left before Timer2 closes the form, counting down from 99.
    ''' </summary>
    Dim timeout As Integer = 99
    Dim lt(168) As Label

    ''' <summary>
    ''' Row, column and three-digit name codes of the last press and release; -1 means no pending
    ''' selection.
    ''' </summary>
    Dim mrow As Integer = -1
    Dim mcol As Integer = -1
    Dim mdown As Integer = -1
    Dim mup As Integer = -1
    Dim mhover As Integer = -1
    Dim mcontroldown As Control
    Dim mcontrolup As Control

    Private Sub tsarray()
        Dim r As Integer
        Dim c As Integer
        Dim i As Integer

        For i = 0 To 167
            lt(i) = New Label
            If ItemTime(i) = 0 Then lt(i).BackColor = System.Drawing.Color.Lime Else lt(i).BackColor = System.Drawing.Color.LightGray
            lt(i).BorderStyle = BorderStyle.FixedSingle
            lt(i).Size = New Size(16, 16)
            lt(i).AllowDrop = True
            AddHandler lt(i).MouseDown, AddressOf Ptr_MouseDown
            AddHandler lt(i).MouseUp, AddressOf Ptr_MouseUp
            AddHandler lt(i).MouseHover, AddressOf Ptr_MouseHover

        Next

        Dim k As Integer = 0
        r = 0
        c = 0
        For r = 0 To 6
            For c = 0 To 23
                ' The name encodes row and column, so row 3, column 5 gives Lts305, which the
                ' mouse handlers parse back with Mid. The fill order k = r * 24 + c matches
                ' ItemTime's index.
                lt(k).Name = "Lts" & Format(r, "0") & Format(c, "00")
                lt(k).Location = New Point(88 + (c * 16), 48 + (r * 16))
                k = k + 1
            Next c
        Next r
        k = 0
        For k = 0 To 167
            Me.Controls.Add(lt(k))
        Next
    End Sub
    Public Sub New(ByRef tm() As Byte)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ItemTime = tm
    End Sub

    ''' <summary>
    ''' Clears any earlier selection, then records the pressed label's code, with Lts305 becoming
    ''' 305 by implicit conversion.
    ''' </summary>
    Private Sub Ptr_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Ptr.MouseDown
        Dim lsender As System.Windows.Forms.Label
        lsender = CType(sender, Label)
        timeout = 99
        mhover = -1
        mup = -1
        mdown = -1
        mrow = -1
        mcol = -1
        mhover = -1

        If Mid(lsender.Name, 1, 3) = "Lts" Then
            mup = -1
            mdown = Mid(lsender.Name, 4, 3)
            mcontroldown = Me.GetChildAtPoint(MousePosition)
        End If

    End Sub

    Private Sub Ptr_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Ptr.MouseUp
        Dim lsender As System.Windows.Forms.Label
        lsender = CType(sender, Label)
        timeout = 99

        If Mid(lsender.Name, 1, 3) = "Lts" Then
            mcontrolup = Me.GetChildAtPoint(MousePosition)
            mup = Mid(lsender.Name, 4, 3)     ' Active Cursor Position
            mrow = Mid(lsender.Name, 4, 1)
            mcol = Mid(lsender.Name, 5, 2)

            Dim cn As Integer
            ' For Lts305, mrow is 3 and mcol is 5, so cn = 5 + 3 * 24 = 77.
            cn = mcol + (mrow * 24)
            ' Toggles only when the release code matches the pressed code.
            If mdown = mup Then
                If ItemTime(cn) = 0 Then
                    ItemTime(cn) = 1
                    lt(cn).BackColor = System.Drawing.Color.LightGray
                Else
                    ItemTime(cn) = 0
                    lt(cn).BackColor = System.Drawing.Color.Lime
                End If

                ' Makes this cell the rectangle anchor and excludes it from the later hover
                ' toggle, since it was already flipped here.
                mhover = cn
            End If

        End If
        ' Timer1 clears the anchor when it ticks, so a hover must arrive before then to extend the
        ' toggle.
        Timer1.Enabled = True
    End Sub

    Private Sub Ptr_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ptr.MouseHover
        If mhover < 0 Then Exit Sub

        Dim lsender As System.Windows.Forms.Label
        lsender = CType(sender, Label)

        ' Row and column bounds are sorted so the rectangle works in any direction from the
        ' anchor; anchor (3,5) with hover (1,8) gives rows 1 to 3 and columns 5 to 8.
        If mup >= 0 And mdown >= 0 Then
            Dim ristart As Integer    ' Starting Row Index
            Dim riend As Integer      ' Ending Row Index
            Dim cistart As Integer    ' Starting Column Index
            Dim ciend As Integer      ' Ending Column Index
            Dim ri As Integer         ' Row Index
            Dim ci As Integer         ' Column Index
            ri = Mid(lsender.Name, 4, 1)
            ci = Mid(lsender.Name, 5, 2)
            If ri > mrow Then
                riend = ri
                ristart = mrow
            Else
                ristart = ri
                riend = mrow
            End If
            If ci > mcol Then
                ciend = ci
                cistart = mcol
            Else
                cistart = ci
                ciend = mcol
            End If
            ' Toggle all labels in the rectangle (if down=up)
            If mup = mdown Then
                Dim l As Integer
                For l = 0 To (167)
                    If l <> mhover Then
                        ri = Mid(lt(l).Name, 4, 1)
                        ci = Mid(lt(l).Name, 5, 2)
                        If ri >= ristart And ri <= riend And ci >= cistart And ci <= ciend Then
                            If ItemTime(l) = 0 Then
                                ItemTime(l) = 1
                                lt(l).BackColor = System.Drawing.Color.LightGray
                            Else
                                ItemTime(l) = 0
                                lt(l).BackColor = System.Drawing.Color.Lime
                            End If

                        End If
                    End If
                Next l
            End If
        End If
        ' Cleared so each click extends at most one rectangle.
        mhover = -1
        mup = -1
        mdown = -1
        mrow = -1
        mcol = -1
    End Sub

    ''' <summary>
    ''' Ends the window for a hover-extended toggle and restarts the idle countdown.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        timeout = 99
        mhover = -1
        mup = -1
        mdown = -1
        mrow = -1
        mcol = -1
    End Sub

    ''' <summary>
    ''' Runs the one-time setup on its first tick, then acts as a one-second countdown; disabling
    ''' and re-enabling keeps a single tick pending.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False

        cntdwn.Text = CStr(timeout)
        timeout = timeout - 1
        ' The displayed value is taken before the decrement, so the display reaches 0 on the tick
        ' that closes the form.
        If timeout < 0 Then
            Me.Close()
        Else
            Timer2.Enabled = True
        End If
        ' The grid is built here rather than in the constructor, after nDescr can have been set by
        ' the caller.
        If initialize = 0 Then
            initialize = 1
            UserInfo.Text = nDescr
            Timer2.Interval = 1000
            Me.Text = "Enable/Disable Days and Times for: "
            Lbl1.Text = "Alert Disabled"
            Lbl2.Text = "Alert Enabled"
            tsarray()
        End If
    End Sub
End Class
