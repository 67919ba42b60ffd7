' Edits one time zone record on a Windows CE form: its name, its list of clocked times, and the
' split rows of the selected time. Setting the TimeZone property drives the display. Nothing puts
' the form in add mode with only the name box showing. A record loads its name and binds its
' times, and each selection change in the times list refills the split grid. Save either appends a
' new record to pTimeZones or renames and updates the current one. The name box's Modified flag
' decides whether Cancel asks to save.
Option Explicit On 

Namespace StopWatch
	Public Class frmTimeZone

		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call

		End Sub

#Region " Variable Declarations "

		Private bolTimeZoneChanged As Boolean
		Private objTimeZone As TimeZone

		Public Property TimeZone() As TimeZone
			Get
				Return objTimeZone
			End Get
			Set(ByVal Value As TimeZone)
				objTimeZone = Value
				' Delete-time stays disabled until cboTimes_SelectedIndexChanged sees a valid
				' selection.
				mnuDeleteTime.Enabled = False
				mnuDelete.Enabled = (Not (Value Is Nothing))
				lblTimes.Visible = (Not (Value Is Nothing))
				cboTimes.Visible = (Not (Value Is Nothing))
				dgrSplits.Visible = (Not (Value Is Nothing))
				If Value Is Nothing Then
					txtName.Text = ""
					' Clearing Modified after setting Text keeps Cancel from offering to save a
					' name the user never typed.
					txtName.Modified = False
				Else
					DisplayTimeZoneData()
				End If
				' Focus goes to the times list only when it shows at least one time; in add mode
				' the list is hidden, so the name box gets focus.
				If (cboTimes.Visible = True) AndAlso (cboTimes.Items.Count > 0) Then
					cboTimes.Focus()
					cboTimes.SelectedIndex = 0
				Else
					txtName.Focus()
				End If
			End Set
		End Property

		Public Sub DisplayTimeZoneData()
			txtName.Text = TimeZone.Name
			txtName.Modified = False
			BindTimes()
			If cboTimes.Items.Count > 0 Then
				cboTimes.SelectedIndex = 0
			Else
				' With no times, the grid gets an empty Splits so rows from a previously shown
				' record do not linger.
				dgrSplits.DataSource = New Splits(Nothing)
			End If
		End Sub

		Public Sub BindTimes()
			' DataSource is cleared first so the new member names take effect and the list rebinds
			' even when Times is the same object as before.
			cboTimes.DataSource = Nothing
			cboTimes.DisplayMember = "DateClockedString"
			cboTimes.ValueMember = "TimeID"
			cboTimes.DataSource = TimeZone.Times
		End Sub

#End Region

#Region " Event Procedures - Misc "

		Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
			' The form hides when the name is unchanged or the user answers No; it stays open only
			' if Save returns False.
			If (txtName.Modified) AndAlso (MsgBox("Do you wish to save changes?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes) AndAlso (Not Save()) Then Return
			Me.Hide()
		End Sub

		Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
			If MsgBox("Are you sure?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
				' Removal goes by the position that IndexOf finds in pTimeZones; setting TimeZone
				' to Nothing afterwards returns the hidden form to add mode.
				pTimeZones.RemoveAt(pTimeZones.IndexOf(TimeZone))
				Me.TimeZone = Nothing
				Me.Hide()
			End If
		End Sub

		Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
			If Save() Then Me.Hide()
		End Sub

		Private Function Save() As Boolean
			If TimeZone Is Nothing Then
				' This local shadows the field, so the form's TimeZone stays Nothing after adding.
				Dim objTimeZone As New TimeZone
				objTimeZone.Name = Me.txtName.Text
				pTimeZones.Add(objTimeZone)
			Else
				TimeZone.Name = Me.txtName.Text
				TimeZone.Update()
			End If
			Return True
		End Function

		Private Sub frmTimeZone_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
			OpenNETCF.WindowsCE.Forms.InputModeEditor.SetInputMode(txtName, OpenNETCF.WindowsCE.Forms.InputMode.T9)
			Me.txtName.Focus()
			' mnuMostLikely copies the Cancel caption, so its click handler below dispatches to
			' Cancel.
			Me.mnuMostLikely.Text = Me.mnuCancel.Text

		End Sub

		Private Sub mnuMostLikely_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMostLikely.Click
			Select Case mnuMostLikely.Text
				Case mnuCancel.Text
					Call mnuCancel_Click(sender, e)
			End Select
		End Sub

#End Region

#Region " Event Procedures - Clocked Times "

		Private Sub mnuDeleteTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteTime.Click
			If cboTimes.SelectedIndex >= 0 Then
				If MsgBox("Are you sure?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
					Dim intIndex As Integer = cboTimes.SelectedIndex
					' Selection is cleared before removal so the grid is not left bound to a time
					' that no longer exists.
					cboTimes.SelectedIndex = -1
					TimeZone.Times.RemoveAt(intIndex)
					BindTimes()
					If cboTimes.Items.Count > 0 Then
						' Reselects the same position, or the one before it when the last item
						' went: deleting index 2 of 3 leaves 2 items, 2+1 > 2, so index 1 is
						' selected.
						If intIndex + 1 <= cboTimes.Items.Count Then
							cboTimes.SelectedIndex = intIndex
						Else
							cboTimes.SelectedIndex = intIndex - 1
						End If
					Else
						dgrSplits.DataSource = New Splits(Nothing)
					End If
				End If
			Else
				MsgBox("Please select a clocked time to remove")
			End If
		End Sub

		Private Sub cboTimes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTimes.SelectedIndexChanged
			If cboTimes.SelectedIndex >= 0 Then
				mnuDeleteTime.Enabled = True
				dgrSplits.DataSource = Nothing
				dgrSplits.DataSource = TimeZone.Times(cboTimes.SelectedIndex).Splits
			Else
				dgrSplits.DataSource = New Splits(Nothing)
				mnuDeleteTime.Enabled = False
			End If
		End Sub

#End Region

#Region " Event Procedures - Name Number Boxes "

		Private Sub txtName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.GotFocus
			' Puts the caret at the end so typing appends to the existing name.
			txtName.SelectionStart = txtName.TextLength
		End Sub

		Private Sub txtName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.LostFocus
			' Trimming rewrites Text, which would mark the box modified, so the earlier flag is
			' put back.
			Dim bolModified As Boolean = txtName.Modified
			txtName.Text = txtName.Text.Trim()
			txtName.Modified = bolModified
		End Sub

#End Region

#Region " Event Procedures - DataGrid "

		Private intGrid1LastRow As Integer = -1

		Private Property Grid1LastRow() As Integer
			Get
				Return intGrid1LastRow
			End Get
			Set(ByVal Value As Integer)
				intGrid1LastRow = Value
			End Set
		End Property

		Private Sub dgrSplits_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgrSplits.KeyDown
			' Grid1LastRow holds the row from the previous key press. Up when that row was 0
			' returns to the times list. Down while the current row still equals it, meaning the
			' grid did not advance, moves to the name box.
			If (e.KeyCode = Keys.Up) And (Grid1LastRow = 0) Then
				cboTimes.Focus()
			ElseIf (e.KeyCode = Keys.Down) And (dgrSplits.CurrentCell.RowNumber = Grid1LastRow) Then
				Me.txtName.Focus()
			End If
			Me.Grid1LastRow = (dgrSplits.CurrentCell.RowNumber)
		End Sub

#End Region

		Private Sub mnuShowGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowGraph.Click
			ShowTimeZoneGraph(Me.TimeZone)
		End Sub

		Private Sub mnuHelpItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click, mnuUserGuide.Click
			If sender Is mnuAbout Then
				ShowHelp(frmHelp.HelpItem.About)
			ElseIf sender Is mnuUserGuide Then
				ShowHelp(frmHelp.HelpItem.UserGuide)
			End If
		End Sub

	End Class
End Namespace
