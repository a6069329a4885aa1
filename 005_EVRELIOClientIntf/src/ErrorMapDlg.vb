Imports EVRELIO.DataBase
Imports EVRELIO.Strucks.Strucks

''' <summary>
''' Adds an error map, or edits the named one. Category and error code are picked by name from the
''' "CategoryType" and "ErrorType" option tables and stored as their numbers (Parm1); the notify
''' list ("U-a,G-b") is picked with UserGroupSelectionDlg. Save writes with AddErrorsMap or
''' ModErrorsMap; GetErrorMap then returns the saved map.
''' </summary>
Public Class ErrorMapDlg

    Private db As AlertDBRemote
    ''' <summary>
    ''' Nothing while adding a map. The edit constructor sets it when the named map is found, and a
    ''' save sets it to the written map.
    ''' </summary>
    Private gMap As ERRORMAP_INFO
    ''' <summary>
    ''' The name before editing, passed to ModErrorsMap next to the edited map because TxtName may
    ''' change the name.
    ''' </summary>
    Private OldName As String
    ''' <summary>
    ''' Kept in the same order as the combo items, so a combo index picks the matching OPTION_INFO
    ''' and its Parm1 number.
    ''' </summary>
    Private m_Categories As OPTION_INFO()
    Private m_ErrorTypes As OPTION_INFO()

    Public Sub New(ByRef dbaseptr As AlertDBRemote)
        MyBase.New()
        InitializeComponent()
        db = dbaseptr
        m_Categories = FillOptions(CmbCategory, "CategoryType")
        m_ErrorTypes = FillOptions(CmbErrorCode, "ErrorType")
        LblNotifyList.Text = ""
    End Sub

    Public Sub New(ByRef dbaseptr As AlertDBRemote, ByVal name As String)
        Me.New(dbaseptr)
        ' If the name is not found, gMap stays Nothing, so the dialog opens empty and a save then
        ' goes down the add path.
        gMap = db.GetErrorsMap(name)
        If gMap Is Nothing Then
            MessageBox.Show("ErrorMap " & name & " Not Found!", "", MessageBoxButtons.OK)
            Return
        End If
        OldName = gMap.Name
        TxtName.Text = gMap.Name
        TxtDescription.Text = gMap.Description
        LblNotifyList.Text = gMap.NotifyList
        SelectOption(CmbCategory, m_Categories, gMap.Category)
        SelectOption(CmbErrorCode, m_ErrorTypes, gMap.ErrorCode)
    End Sub

    Public Function GetErrorMap() As ERRORMAP_INFO
        Return gMap
    End Function

    Private Function FillOptions(ByVal cmb As ComboBox, ByVal cat As String) As OPTION_INFO()
        Dim opts As OPTION_INFO() = db.GetAllOptions(cat)
        ' A Nothing from the server becomes an empty array, so SelectOption and BtnSave_Click can
        ' index it without a null check.
        If opts Is Nothing Then Return New OPTION_INFO() {}
        For Each opt As OPTION_INFO In opts
            cmb.Items.Add(opt.Type)
        Next
        If opts.Length > 0 Then cmb.SelectedIndex = 0
        Return opts
    End Function

    Private Sub SelectOption(ByVal cmb As ComboBox, ByVal opts As OPTION_INFO(), ByVal number As Integer)
        For i As Integer = 0 To opts.Length - 1
            ' Parm1 is a string, and Val reads its leading number: "3" gives 3, and text with no
            ' leading digits gives 0. The loop does not stop at a match, so if two options share a
            ' number the last one wins. With no match, the first item chosen by FillOptions stays.
            If Val(opts(i).Parm1) = number Then cmb.SelectedIndex = i
        Next
    End Sub

    Private Sub BtnNotifyList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNotifyList.Click
        Dim dlg As New UserGroupSelectionDlg(db, LblNotifyList.Text)
        ' The current list is passed in as the starting selection, and it is replaced only when
        ' the selection dialog ends with OK.
        If dlg.ShowDialog() = DialogResult.OK Then LblNotifyList.Text = dlg.m_NotifyList
    End Sub

    ''' <summary>
    ''' A new name that already exists keeps the dialog open.
    ''' </summary>
    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        Dim map As ERRORMAP_INFO = gMap
        If map Is Nothing Then
            ' The clash check runs only for a new map, against the name as typed.
            If Not db.GetErrorsMap(TxtName.Text) Is Nothing Then
                MsgBox("Error Map Already Exists", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Error")
                Return
            End If
            map = New ERRORMAP_INFO
        End If
        map.Name = TxtName.Text
        map.Description = TxtDescription.Text
        ' With no option selected (an empty table), Category and ErrorCode keep their earlier
        ' values, or the defaults of a new ERRORMAP_INFO.
        If CmbCategory.SelectedIndex >= 0 Then map.Category = Val(m_Categories(CmbCategory.SelectedIndex).Parm1)
        If CmbErrorCode.SelectedIndex >= 0 Then map.ErrorCode = Val(m_ErrorTypes(CmbErrorCode.SelectedIndex).Parm1)
        map.NotifyList = LblNotifyList.Text
        If gMap Is Nothing Then
            db.AddErrorsMap(map)
        Else
            db.ModErrorsMap(OldName, map)
        End If
        ' GetErrorMap hands this record to the caller after the dialog closes.
        gMap = map
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
