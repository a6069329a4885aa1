' Shows the options of one category, loaded from the database, in a list that the user can add to,
' edit, delete from and sort by a clicked column. Each row keeps its OPTION_INFO record in Tag,
' with Type, Parm1 and Description as its three columns. Add and modify open OptionsDlg, which
' writes to the database itself and hands back its record in m_Option on OK. Delete calls
' db.DelOption directly. The two comparer classes order rows by one column's text, either
' ascending or descending.
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks

Public Class NOptionsDlg

	Private db As AlertDBRemote
	Private CatType As String

	''' <summary>
	''' Index of the last sorted column. -1 means no column yet, so the first click on any column
	''' keeps the current Sorting and only installs a comparer.
	''' </summary>
	Private col As Integer = -1
	Public Sub New(ByRef dbaseptr As AlertDBRemote, ByVal cat As String)
		MyBase.New()

		'
		' Required by the Windows Form Designer
		'
		InitializeComponent()

		Me.CatType = cat
		db = dbaseptr

	End Sub

	Public Sub New()
		MyBase.New()

		'
		' Required by the Windows Form Designer
		'
		InitializeComponent()

	End Sub

	Private Sub NOptionsDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim opts As OPTION_INFO()
		Dim item As OPTION_INFO
		Dim item1 As ListViewItem
		' Rows come only from this form's category. A Nothing result leaves the list empty.
		opts = db.GetAllOptions(CatType)
		If (opts Is Nothing) Then Exit Sub
		For Each item In opts
			item1 = New ListViewItem
			item1.Tag = item		'save record
			item1.Text = item.Type
			item1.SubItems.Add(item.Parm1)
			item1.SubItems.Add(item.Description)
			ListView1.Items.Add(item1)
		Next
	End Sub
	'
	'Toolbar Added 12/19
	'
	Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick

		' Dispatch is by button caption, and any other caption does nothing.
		Dim b As String = e.Button.Text
		If (b = "Add") Then
			AddIt()

		ElseIf (b = "Mod") Then
			ModIt()
		ElseIf (b = "Del") Then
			DelIt()
		End If

	End Sub

	Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
		AddIt()
	End Sub

	Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
		ModIt()
	End Sub

	Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
		DelIt()
	End Sub

	Private Sub AddIt()
		' OptionsDlg adds the option to the database before returning OK, so only the list row is
		' built here. Dispose is needed because a form shown with ShowDialog is not disposed when
		' it closes.
		Dim dlg As New OptionsDlg(db, CatType)
		dlg.Text = "Custom " + CatType + " Types"
		dlg.Label1.Text = "Name"
		dlg.Label2.Text = "Number"

		If (dlg.ShowDialog() = Windows.Forms.DialogResult.OK) Then
			Dim item1 As New ListViewItem
			item1.Tag = dlg.m_Option		'save record
			item1.Text = dlg.m_Option.Type
			item1.SubItems.Add(dlg.m_Option.Parm1)
			item1.SubItems.Add(dlg.m_Option.Description)
			ListView1.Items.Add(item1)
		End If
		dlg.Dispose()

	End Sub

	Private Sub ModIt()
		' Only the first selected row is edited. With no selection, nothing happens.
		If ListView1.SelectedItems.Count = 0 Then Exit Sub
		Dim item1 As ListViewItem = ListView1.SelectedItems(0)
		' OptionsDlg edits a copy of this record, which replaces it on OK.
		Dim opitem As OPTION_INFO = CType(item1.Tag, OPTION_INFO)
		Dim dlg As New OptionsDlg(db, opitem)
		dlg.Text = "Custom " + CatType + " Types"
		dlg.Label1.Text = "Name"
		dlg.Label2.Text = "Number"

		If (dlg.ShowDialog() = Windows.Forms.DialogResult.OK) Then

			' SubItems(0) is the item's own Text, so the three columns are rewritten in display
			' order.
			item1.SubItems(0).Text = dlg.m_Option.Type
			item1.SubItems(1).Text = dlg.m_Option.Parm1
			item1.SubItems(2).Text = dlg.m_Option.Description
			item1.Tag = dlg.m_Option		'save record
		End If
		dlg.Dispose()

	End Sub

	Private Sub DelIt()
		If ListView1.SelectedItems.Count = 0 Then Exit Sub
		Dim item1 As ListViewItem = ListView1.SelectedItems(0)
		Dim opitem As OPTION_INFO = CType(item1.Tag, OPTION_INFO)

		If MsgBox("Delete " + opitem.Type + "Option?", MsgBoxStyle.YesNo, "Question") = MsgBoxResult.Yes Then
			' Deletes by category and Type, the same key OptionsDlg uses to look options up.
			db.DelOption(CatType, opitem.Type)
			ListView1.Items.Remove(item1)
		End If
	End Sub

	Private Sub ListView1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick

		' A second click on the same column flips the order, while a new column keeps the current
		' one. Example: clicking column 2 twice from Ascending first sets col=2 and stays
		' Ascending, then switches to Descending.
		If e.Column = col Then
			If ListView1.Sorting = SortOrder.Ascending Then
				ListView1.Sorting = SortOrder.Descending
			Else
				ListView1.Sorting = SortOrder.Ascending
			End If
		End If

		col = e.Column

		' Assigning ListViewItemSorter re-sorts the list. If Sorting is None, neither case matches
		' and the sorter is left as it was.
		Select Case ListView1.Sorting
			Case SortOrder.Ascending
				ListView1.ListViewItemSorter = New LViewItemAscComparer(e.Column)
			Case SortOrder.Descending
				ListView1.ListViewItemSorter = New LViewItemDesComparer(e.Column)
		End Select
	End Sub
End Class

Friend Class LViewItemAscComparer
	Implements System.Collections.IComparer
	Private col As Integer = 0

	Public Sub New()
		col = 0
	End Sub

	Public Sub New(ByVal column As Integer)
		col = column
	End Sub

	Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
		' Compares the column's text as strings, so the number "10" sorts before "9".
		Return [String].Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
	End Function
End Class

Friend Class LViewItemDesComparer
	Implements System.Collections.IComparer
	Private col As Integer = 0

	Public Sub New()
		col = 0
	End Sub

	Public Sub New(ByVal column As Integer)
		col = column
	End Sub

	Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
		' The arguments are swapped relative to the ascending comparer, which reverses the order.
		Return [String].Compare(CType(y, ListViewItem).SubItems(col).Text, CType(x, ListViewItem).SubItems(col).Text)
	End Function
End Class
