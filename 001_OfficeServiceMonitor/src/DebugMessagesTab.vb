''' <summary>
''' The "Trace Log" tab: one row for each message the service traces to the monitor.
''' </summary>
Public Class DebugMessagesTab
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Holds one row per traced message, with its columns in the order of the header array below.
    ''' </summary>
    Private m_List As New ListView

    Public Sub New()
        m_List.Dock = DockStyle.Fill
        m_List.View = View.Details
        For Each col As String In New String() {"Time", "Dir", "Type", "Var", "From", "To", "Data"}
            m_List.Columns.Add(col, 60)
        Next
        Me.Controls.Add(m_List)
    End Sub

    Public Sub AddMsg(ByVal dir As Byte, ByVal msg As EVRELIO.Strucks.Strucks.ALERT_MSG)
        ' AddMsg may be called from any thread. Off the UI thread it calls itself again through
        ' Invoke with the same arguments, which blocks the caller until the row exists, so the
        ' ListView is only touched on its own thread.
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Byte, EVRELIO.Strucks.Strucks.ALERT_MSG)(AddressOf AddMsg), dir, msg)
            Return
        End If
        ' Data stays empty when DataObj is Nothing, and Time is the moment the row is added.
        m_List.Items.Add(New ListViewItem(New String() {Now.ToLongTimeString, CStr(dir), msg.Msg_Type.ToString, msg.Msg_Var.ToString, _
            msg.Src_ID.ToString & " " & msg.FromName, msg.Dest_ID.ToString & " " & msg.ToName, If(msg.DataObj Is Nothing, "", msg.DataObj.ToString)}))
    End Sub

End Class
