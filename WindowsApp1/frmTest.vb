' The form shows two custom controls: a list box of colored items with tab-aligned columns and
' line breaks, and a combo box with one item for each font-style combination. Drop-down mouse
' events, mouse moves over the box and selection changes all end in ShowExtComboBoxTooltip. That
' method turns list-relative points into combo-box points and decides whether the tooltip must be
' redrawn. Its static variables keep the last point and index across calls from every handler. A
' check box swaps the drop-down button between an image-list bitmap and the default, and this runs
' once when the combo box first becomes visible.
Imports System.ComponentModel
Imports System.Drawing
Imports ExtListAndCombo
Imports ExtListAndCombo.ExtComboBox

Public Class frmTest

	Private IsFirstTime As Boolean = True

	Private Sub frmTest_Load(sender As Object, e As EventArgs) Handles MyBase.Load

		With elbExtListBox
			.HorizontalScrollbar = True
			With .Items
				.Add("Col 1, Row 1" & vbTab & "Col 2, Row 1" & vbTab & "Col 3, Row 1" & vbCrLf &
					 "Col 1, Row 2" & vbTab & "Col 2, Row 2" & vbTab & "Col 3, Row 2", Nothing, Nothing, Color.Blue, Color.Yellow)
				.Add("Short Column" & vbTab & "This is a long column" & vbTab & "Another Column", Nothing, Nothing, Color.Red, Color.Gold)
				.Add("This list can have" & vbCrLf & "lined-up tabs and" & vbCrLf & "multiple rows", Nothing, Nothing, Color.Green, Color.Yellow)
				.Add("Column 1 is here" & vbTab & "Column 2 is here" & vbTab & "Column 3 is here", Nothing, Nothing, Color.Yellow, Color.Red)
			End With
		End With

		pbxDropDownButton.Image = CType(imglstExtComboBoxImages.Images(AlternateButton), Bitmap)

		With ecbExtComboBox

			.CustomDropDownButton = Nothing
			With .Items
				' FontStyle is a flag set in which Regular is 0 and the Or of the other four
				' styles is 15, so the loop adds 16 items, one per combination. The same number
				' picks the item's image, so the image list needs entries 0 to 15.
				For FontStyleNumber = FontStyle.Regular To FontStyle.Regular Or FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline Or FontStyle.Strikeout
					.Add(New ExtListAndCombo.ItemInfo("Item # " & (FontStyleNumber + 1).ToString & " in this particular font style", imglstExtComboBoxImages.Images(FontStyleNumber), New Font(ecbExtComboBox.Font, FontStyleNumber), Color.Black, Color.White))
				Next
			End With

			' A Simple-style combo box has no drop-down button, so the button controls are hidden
			' then.
			Dim DropListOnly = (.DropDownStyle <> ComboBoxStyle.Simple)
			chkDropDownButton.Visible = DropListOnly
			pbxDropDownButton.Visible = DropListOnly
			lblDropDownButton.Visible = DropListOnly

		End With

	End Sub


	Private Sub ecbExtComboBox_DropDownMouseMove(sender As Object, e As Windows.Forms.MouseEventArgs) Handles ecbExtComboBox.DropDownMouseMove, ecbExtComboBox.DropDownMouseDown, ecbExtComboBox.DropDownMouseUp, ecbExtComboBox.DropDownMouseWheel

		With ecbExtComboBox

			' ItemName turns the -1 result into "no item".
			Dim IndexOfItemHoveredOver = .IndexFromDropDownPoint(e.X, e.Y, True)

			Dim Status = String.Concat("Drop-down list:" & vbCrLf &
									   "   client coordinates: ", e.X.ToString, ", ", e.Y.ToString, vbCrLf &
									   "   button(s): ", e.Button.ToString, "; click(s): ", e.Clicks.ToString, "; delta: ", e.Delta, vbCrLf)
			Dim ToolString = "hovering over " & ItemName(IndexOfItemHoveredOver)
			Status &= "   " & ToolString
			lblDropDownListMouseStatus.Text = Status

			' The point passed here is relative to the drop-down list, and the called method adds
			' the list's offset.
			ShowExtComboBoxTooltip(ecbExtComboBox, tltpExtComboBox, ToolString, e.X, e.Y)

		End With

	End Sub


	Private Sub chkDropDownButton_CheckedChanged(sender As Object, e As EventArgs) Handles chkDropDownButton.CheckedChanged

		With ecbExtComboBox

			If .DropDownStyle = ComboBoxStyle.Simple Then Exit Sub
			' Won't occur unless directly modified in frmTest; VB won't let you while designing!  Designer code "fixes" or removes DropDownStyle.Simple in Form Designer.vb.
			' Each image made here is a new bitmap, so the one it replaces is released.
			Dim OldPreview As Image = pbxDropDownButton.Image, OldButton As Bitmap = .CustomDropDownButton
			If chkDropDownButton.Checked Then
				.CustomDropDownButton = CType(imglstExtComboBoxImages.Images(AlternateButton), Bitmap)
				pbxDropDownButton.Image = New Bitmap(.CustomDropDownButton, .DropDownButtonSize)
			Else
				.CustomDropDownButton = Nothing
				pbxDropDownButton.Image = .DefaultDropDownButton
			End If
			' The old images are disposed only after their replacements are assigned, so neither
			' control is left holding a disposed image.
			If OldPreview IsNot Nothing Then OldPreview.Dispose()
			If OldButton IsNot Nothing Then OldButton.Dispose()

		End With

	End Sub


	Private Sub ecbExtComboBox_VisibleChanged(sender As Object, e As EventArgs) Handles ecbExtComboBox.VisibleChanged

		With ecbExtComboBox

			' IsFirstTime limits this to the first time the box is shown, which sets the button
			' preview once.
			If .Visible AndAlso IsFirstTime Then
				chkDropDownButton_CheckedChanged(Me, e)
				IsFirstTime = False
			End If

		End With
	End Sub


	Private Sub elbExtListBox_CaretIndexChanged(sender As Object, e As EventArgs) Handles elbExtListBox.CaretIndexChanged
		tltpExtListBox.SetToolTip(elbExtListBox, "Caret index: " & elbExtListBox.CaretIndex.ToString)
	End Sub


	Private Sub ecbExtComboBox_MouseMove(sender As Object, e As MouseEventArgs) Handles ecbExtComboBox.MouseMove
		ShowSelectedItem(e.X, e.Y)
	End Sub

	Private Sub ecbExtComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ecbExtComboBox.SelectedIndexChanged
		ShowSelectedItem()
	End Sub

	Private Sub ecbExtComboBox_MouseLeave(sender As Object, e As EventArgs) Handles ecbExtComboBox.MouseLeave
		ShowExtComboBoxTooltip(ecbExtComboBox, tltpExtComboBox, "")
	End Sub

''' <summary>
''' Milliseconds the tooltip stays up, passed to ToolTip.Show.
''' </summary>
Private TooltipDuration As Integer = 5000

''' <summary>
''' Key of the custom button bitmap in the image list.
''' </summary>
Private AlternateButton As String = "Custom Drop-Down Button"

Private Function ItemName(Index As Integer) As String

	Return If(Index = -1, "no item", "this item: """ & ecbExtComboBox.Items(Index).ToString & """")

End Function

''' <summary>
''' The default of -1 means no mouse position, so the tooltip reuses its last position.
''' </summary>
Private Sub ShowSelectedItem(Optional ByVal X As Integer = -1, Optional ByVal Y As Integer = -1)

	Dim ToolString = "selected " & ItemName(ecbExtComboBox.SelectedIndex)
	ShowExtComboBoxTooltip(ecbExtComboBox, tltpExtComboBox, ToolString, X, Y)

End Sub

Public Sub ShowExtComboBoxTooltip(ecb As ExtComboBox, tltp As ToolTip, Text As String, Optional ByVal X As Integer = -1, Optional ByVal Y As Integer = -1, Optional ByVal AreForcingRedraw As Boolean = False)

	' Static locals persist between calls and are shared by every caller.
	Static OldX As Integer = 0, OldY As Integer = 0, OldSelectedIndex As Integer = -1

	' Blank text, as sent by MouseLeave, just hides the tooltip.
	If String.IsNullOrWhiteSpace(Text) Then

		tltp.Hide(ecb)

	Else

		With ecb
			Dim ClientZoneX As Integer, ClientZoneY As Integer

			Dim tP As Rectangle
			If .DroppedDown Then
				tP = .DropDownRectangle(False)
				ClientZoneX = tP.X
				' While dropped down, Y is shifted by the box height, since the tooltip is placed
				' relative to the combo box itself; the hit test and tP take the list's own point.
				ClientZoneY = .Height + tP.Y
			Else
				tP = .ClientRectangle
				ClientZoneX = tP.X
				ClientZoneY = tP.Y
			End If

			Dim x1 As Integer, y1 As Integer

			' For example, X = 10 while dropped down with tP.X = 0 gives x1 = 10, and X = -1 keeps
			' OldX.
			If X > -1 Then x1 = X + ClientZoneX Else x1 = OldX
			If Y > -1 Then y1 = Y + ClientZoneY Else y1 = OldY

			' A changed selection always redraws, while the same selection at the same point
			' returns early unless forced.
			If .SelectedIndex <> OldSelectedIndex Then
				OldSelectedIndex = .SelectedIndex
			Else
				If x1 = OldX AndAlso y1 = OldY AndAlso Not AreForcingRedraw Then Exit Sub
				' The offsets are subtracted again so the hit test uses list coordinates.
				OldSelectedIndex = .IndexFromDropDownPoint(x1 - ClientZoneX, y1 - ClientZoneY, True)
			End If

			tltp.Hide(ecb)

			' The tooltip sits 3 pixels plus half the cursor height below the point, so a 32-pixel
			' cursor puts it 19 pixels lower.
			If tP.Contains(x1 - ClientZoneX, y1 - ClientZoneY) OrElse OldSelectedIndex > -1 Then tltp.Show(Text, ecb, x1, y1 + 3 + ecb.Cursor.Size.Height \ 2, TooltipDuration)

			OldX = x1
			OldY = y1
		End With

	End If

End Sub


End Class
