' A modal editor for the item list of an ExtListBox or ExtComboBox. It copies the owning control's
' drawing settings into a preview list (elbList) so the user can add, remove, reorder and restyle
' items, and on OK it rebuilds the collection from that list only if something changed. Selection
' drives the form: SelectedIndexChanged calls SetControls, which notices a new current index,
' gives that item a fresh undo stack and pushes a copy of its value into the property grid. Value
' edits pass through UpdateItemValue, while structural edits set AreUpdatingList so that the list
' events raised during RemoveAt and Insert are ignored.
Imports System.Windows.Forms
Imports System.Drawing.Design

Friend Class frmListCollection
    Public Sub New(ByVal ItemInfoList As ItemInfoCollection)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mnuMoveUp.ShortcutKeys = Keys.Up Or Keys.Alt
        mnuMoveDown.ShortcutKeys = Keys.Down Or Keys.Alt
        ' Mono's PropertyGrid carries a ContextMenu of its own, which would win over ctmItemTemplate.
        pgItemTemplate.ContextMenu = Nothing

        IsCollectionChanged = False
        Me.ItemInfoList = ItemInfoList
    End Sub

    'Values being used for the form.
    Public IsCollectionChanged As Boolean = False
    ''' <summary>
    ''' The caller reads this after the dialog closes. btnOk replaces it with a new collection only
    ''' when IsCollectionChanged is set; otherwise it stays the collection passed in.
    ''' </summary>
    Public ItemInfoList As ItemInfoCollection
    ''' <summary>
    ''' Belongs to the item at CurrentItemIndex. It is recreated when the selection moves to another
    ''' item and set to Nothing when there is no valid selection.
    ''' </summary>
    Private CustomTypeUndoStack As CustomTypeUndoStack(Of ItemTemplate)
    ''' <summary>
    ''' CurrentItemIndex is the index SetControls last accepted, and -1 means no item. The edit
    ''' handlers clear IsSelectionChanged before setting SelectedIndex, so afterwards it shows
    ''' whether SelectedIndexChanged actually fired.
    ''' </summary>
    Private CurrentItemIndex As Integer = -1, IsSelectionChanged As Boolean = False
    ''' <summary>
    ''' While True, SelectedIndexChanged and the selection bookkeeping in SetControls are skipped,
    ''' so the temporary states left by RemoveAt and Insert are not treated as user selections.
    ''' </summary>
    Private AreUpdatingList As Boolean = False
    ''' <summary>
    ''' These are restored to elbList when chkHighlightItem is checked, replacing the current item's
    ''' own colours.
    ''' </summary>
    Private StandardHTC As Color, StandardHBC As Color 'Normal TextColor and BackColor for highlighted item
    ''' <summary>
    ''' chkHighlightItem returns focus here, but only when this is elbList or pgItemTemplate.
    ''' </summary>
    Private MostRecentControl As Control 'The last control this form had focus

    Private Sub frmListCollection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A failed validation keeps focus where it is, so pgItemTemplate_Validating can commit an
        ' edit that is still pending in the grid.
        Me.AutoValidate = AutoValidate.EnablePreventFocusChange

        With ItemInfoList
            ' Any control that is not an ExtListBox is cast to ExtComboBox, so ExtControl must be
            ' one of these two types or the DirectCast throws.
            If TypeOf .ExtControl Is ExtListBox Then
                Dim selctrl As ExtListBox = DirectCast(.ExtControl, ExtListBox)
                elbList.DrawMode = selctrl.DrawMode
                ' ItemHeight is copied only in fixed-height mode; in other modes elbList keeps its
                ' own height.
                If selctrl.DrawMode = ExtListAndCombo.DrawMode.UseFixedHeight Then elbList.ItemHeight = selctrl.ItemHeight
                elbList.DefaultImage = selctrl.DefaultImage
                elbList.ImageSize = selctrl.ImageSize
                elbList.ImagePadding = selctrl.ImagePadding
                elbList.AlignText = selctrl.AlignText
                StandardHTC = selctrl.HighlightTextColor
                StandardHBC = selctrl.HighlightBackColor
            Else
                Dim selctrl As ExtComboBox = DirectCast(.ExtControl, ExtComboBox)
                elbList.DrawMode = selctrl.DrawMode
                If selctrl.DrawMode = ExtListAndCombo.DrawMode.UseFixedHeight Then elbList.ItemHeight = selctrl.ItemHeight
                elbList.DefaultImage = selctrl.DefaultImage
                elbList.ImageSize = selctrl.ImageSize
                elbList.ImagePadding = selctrl.ImagePadding
                elbList.AlignText = selctrl.AlignText
                StandardHTC = selctrl.HighlightTextColor
                StandardHBC = selctrl.HighlightBackColor
            End If

            With .ExtControl
                Me.Text = "Items for " & .Name & "(" & .GetType.Name & ")"
                elbList.Font = .Font
                elbList.ForeColor = .ForeColor
                elbList.BackColor = .BackColor
            End With
        End With

        With elbList
            ' Setting SelectedIndex to 0 raises SelectedIndexChanged, and that handler runs
            ' SetControls to build the undo stack and fill the grid.
            If ItemInfoList.Count > 0 Then
                .Items.AddRange(ItemInfoList.ToArray)
                .SelectedIndex = 0
            Else
                ' On an empty list the index is already -1, so no event fires and SetControls must
                ' be called directly to disable the item controls.
                .SelectedIndex = -1
                SetControls()
            End If
        End With

    End Sub

    'OK button - return the current items in the ListBox to the calling control
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' If a child fails validation, for example an invalid pending grid value, the dialog
        ' closes as Cancel.
        If Me.ValidateChildren() = False Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            ' The new collection keeps the same ExtControl and takes the list's current item
            ' order.
            If IsCollectionChanged Then ItemInfoList = New ItemInfoCollection(ItemInfoList.ExtControl, elbList.Items.ToArray)
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    'Cancel button - return nothing to the calling control
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub elbList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles elbList.SelectedIndexChanged
        ' Only changes the user makes reach SetControls here; changes made inside the form's own
        ' RemoveAt and Insert calls are ignored.
        If Not AreUpdatingList Then
            IsSelectionChanged = True
            SetControls()
        End If
    End Sub

    'Process a double click for the listbox.  If a valid item is currently selected in the listbox
    'then the property grid gets the focus.
    Private Sub elbList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles elbList.DoubleClick
        If CurrentItemIndex > -1 Then pgItemTemplate.Select()
    End Sub

    'AddItem
    Private Sub btnAddItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddItem.Click
        With elbList
            ' A default item normalized for the owning control, the same base that the Default
            ' reset menus use.
            Dim NewII As ItemInfo = GetNormalizedItemInfo(ItemInfoList.ExtControl, Nothing)
            ' The new item goes just below the current one. With current 2 it is inserted and
            ' selected at 3, and with an empty list (current -1) it lands at 0. If the insert
            ' fails, InsertIndex becomes 0 and the current item is reselected.
            Dim InsertIndex As Integer = 1
            With .Items
                AreUpdatingList = True
                Try
                    .Insert(CurrentItemIndex + InsertIndex, NewII)
                    IsCollectionChanged = True
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    InsertIndex = 0
                End Try
                AreUpdatingList = False
                ' Cleared so the SelectedIndex assignment below reveals whether the change event
                ' ran.
                IsSelectionChanged = False
            End With
            .SelectedIndex = CurrentItemIndex + InsertIndex
            If IsSelectionChanged = True Then
                'If the InsertIndex is 0 then SelectedIndexChanged will not be fired and we need to manually reset the controls
                'If InsertIndex = 1 then SelectedIndexChanged will fire and nothing more needs to be done
            Else
                SetControls()
            End If
            ' Focus moves to the grid so the new item can be edited at once.
            pgItemTemplate.Select()
        End With
    End Sub

    'Remove the currently selected item
    Private Sub btnRemoveItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveItem.Click
        With elbList
            ' Acts only when an item is current.
            If CurrentItemIndex > -1 Then
                Dim SelInc As Integer = -1
                AreUpdatingList = True
                With .Items
                    Try
                        .RemoveAt(CurrentItemIndex)
                        IsCollectionChanged = True
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                        SelInc = 0
                    End Try
                    AreUpdatingList = False
                    IsSelectionChanged = False

                    ' The item above is normally selected (removing index 3 selects 2). Removing
                    ' the first item selects index 0, which is now the next item, so CurrentItemIndex
                    ' is cleared for SetControls to load it with its own undo stack; removing the
                    ' only item leaves -1.
                    If CurrentItemIndex = 0 AndAlso SelInc = -1 AndAlso .Count > 0 Then CurrentItemIndex = -1 : SelInc = 1
                End With
                ' Normally selects the item above, so removing 3 selects 2. After a failed removal
                ' SelInc is 0 and the same index is reselected.
                .SelectedIndex = CurrentItemIndex + SelInc
                If IsSelectionChanged = True Then
                    'If the SelInc is 0 then SelectedIndexChanged will not be fired and we need to manually reset the controls
                    'If SelInc = -1 then SelectedIndexChanged will fire and nothing more needs to be done
                Else
                    SetControls()
                End If
                ' Focus returns to the list after the removal.
                .Select()
            End If
        End With
    End Sub

    'Move the currently selected element either up or down, based on arg
    Private Sub btnMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click, btnMoveUp.Click
        With elbList
            If CurrentItemIndex > -1 Then
                ' Up and Down share this handler, and sender decides the direction. Moving index 2
                ' down removes it, reinserts it at 3 and selects 3.
                Dim Inc As Integer = If(sender Is btnMoveUp, -1, +1), SelInc As Integer = 0
                With .Items
                    AreUpdatingList = True
                    ' The item and count are captured before removal so the recovery code can tell
                    ' whether RemoveAt already happened.
                    Dim CurrentII As ItemInfo = .ItemInfo(CurrentItemIndex), Count As Integer = .Count
                    Try 'remove it, and then add it at its new place in the list
                        .RemoveAt(CurrentItemIndex)
                        IsCollectionChanged = True
                        .Insert(CurrentItemIndex + Inc, CurrentII)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                        Try
                            ' If the item was removed but could not be reinserted at the new spot,
                            ' it goes back to its old index and stays selected (Inc 0).
                            If .Count < Count Then
                                .Insert(CurrentItemIndex, CurrentII)
                                Inc = 0
                            End If
                        Catch ex2 As Exception
                            MessageBox.Show(ex2.Message)
                            ' If even that fails, the item is gone: the item above is selected, or
                            ' index 0 when the first item was moved and others remain.
                            If CurrentItemIndex = 0 AndAlso .Count > 0 Then Inc = 0 Else Inc = -1
                        End Try
                    End Try
                    AreUpdatingList = False
                    IsSelectionChanged = False
                End With
                .SelectedIndex = CurrentItemIndex + Inc
                If IsSelectionChanged = True Then
                    'If the Inc is 0 then SelectedIndexChanged will not be fired and we need to manually reset the controls
                    'If Inc = -1 then SelectedIndexChanged will fire and nothing more needs to be done
                Else
                    SetControls()
                End If
                .Select()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Each menu item's Tag picks the property to reset. Names containing "Original" reset to the
    ''' value the item had when its undo stack was created, and the others reset to a freshly
    ''' normalized default item.
    ''' </summary>
    Private Sub mnuDefaultBackColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDefaultAll.Click, mnuDefaultBackColor.Click, _
        mnuDefaultColor.Click, mnuDefaultFont.Click, mnuDefaultImage.Click, mnuDefaultValue.Click, mnuOriginalAll.Click, mnuOriginalBackColor.Click, mnuOriginalColor.Click, _
        mnuOriginalFont.Click, mnuOriginalImage.Click, mnuOriginalValue.Click
        With CustomTypeUndoStack
            ' A copy is edited so the value held on the undo stack is left as it was.
            Dim NewIT As ItemTemplate = .CurrentValue.Copy
            Dim DefaultIT As ItemTemplate
            Dim CurrentMenuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If CurrentMenuItem.Name.Contains("Original") Then DefaultIT = .InitialValue Else DefaultIT = New ItemTemplate(GetNormalizedItemInfo(ItemInfoList.ExtControl, Nothing))
            Select Case CurrentMenuItem.Tag.ToString
                Case "BackColor"
                    NewIT.BackColor = DefaultIT.BackColor
                Case "Color"
                    NewIT.Color = DefaultIT.Color
                Case "Font"
                    NewIT.Font = DefaultIT.Font
                Case "Image"
                    NewIT.Image = DefaultIT.Image
                Case "Value"
                    NewIT.Value = DefaultIT.Value
                Case "ALL"
                    NewIT = DefaultIT
                Case Else
                    ' A Tag that matches none of these cases changes nothing and adds no undo
                    ' step.
                    Exit Sub
            End Select
            UpdateItemValue(NewIT)
        End With
    End Sub

    Private Sub mnuUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRedo.Click, mnuUndo.Click
        With CustomTypeUndoStack
            If sender Is mnuUndo Then .Undo() Else .Redo()
            ' True stops UpdateItemValue from pushing the restored value back onto the stack as a
            ' new change.
            UpdateItemValue(.CurrentValue, True)
        End With
    End Sub

    Private Sub pgItemTemplate_PropertyValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs) Handles pgItemTemplate.PropertyValueChanged
        With pgItemTemplate
            ' Each committed grid change becomes one undo step and immediately replaces the list
            ' entry.
            If .SelectedObject IsNot Nothing Then UpdateItemValue(DirectCast(.SelectedObject, ItemTemplate))
        End With
    End Sub

    Private Sub pgItemTemplate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles pgItemTemplate.Validating
        With pgItemTemplate
            ' Only an edit the grid still holds is committed; otherwise its object is an unchanged
            ' copy of the current value, and committing it would count as a change.
            If .SelectedObject IsNot Nothing AndAlso IsGridEditPending() Then UpdateItemValue(DirectCast(.SelectedObject, ItemTemplate))
        End With
    End Sub

    ''' <summary>
    ''' Compares the grid's copy with the stack's current value field by field. Image is compared by
    ''' reference and Font by Equals.
    ''' </summary>
    Private Function IsGridEditPending() As Boolean
        Dim GridIT As ItemTemplate = DirectCast(pgItemTemplate.SelectedObject, ItemTemplate), CurrentIT As ItemTemplate = CustomTypeUndoStack.CurrentValue
        Return GridIT.Value <> CurrentIT.Value OrElse GridIT.Image IsNot CurrentIT.Image OrElse Not Equals(GridIT.Font, CurrentIT.Font) _
            OrElse GridIT.Color <> CurrentIT.Color OrElse GridIT.BackColor <> CurrentIT.BackColor
    End Function

    Private Sub pgItemTemplate_SelectedGridItemChanged(ByVal sender As Object, ByVal e As SelectedGridItemChangedEventArgs) Handles pgItemTemplate.SelectedGridItemChanged
        ' Passing False only refreshes the highlight and leaves the grid's object in place, so
        ' moving between grid rows does not discard the edit being made.
        SetGridAndMenu(False)
    End Sub

    Private Sub pgItemTemplate_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pgItemTemplate.Enter
        MostRecentControl = pgItemTemplate
        pgItemTemplate.ExpandAllGridItems()
        SetGridAndMenu()
    End Sub

    ''' <summary>
    ''' The context menu reuses the button handlers by calling them directly with the matching
    ''' button as sender.
    ''' </summary>
    Private Sub ctmItemList_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ctmItemList.ItemClicked
        Select Case True
            Case e.ClickedItem Is mnuAddItem
                btnAddItem_Click(btnAddItem, New EventArgs)
            Case e.ClickedItem Is mnuRemoveItem
                btnRemoveItem_Click(btnRemoveItem, New EventArgs)
            Case e.ClickedItem Is mnuMoveUp
                btnMoveUp_Click(btnMoveUp, New EventArgs)
            Case e.ClickedItem Is mnuMoveDown
                btnMoveUp_Click(btnMoveDown, New EventArgs)
            Case e.ClickedItem Is mnuGoToGrid
                elbList_DoubleClick(elbList, New EventArgs)
        End Select
    End Sub

    Private Sub chkHighlightItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHighlightItem.CheckedChanged
        With elbList
            If CurrentItemIndex > -1 Then
                ' When checked, the list uses the control's standard highlight colours. When
                ' unchecked, the selected item is drawn in its own Color and BackColor so it looks
                ' as it will when not selected.
                If chkHighlightItem.Checked Then
                    .HighlightTextColor = StandardHTC
                    .HighlightBackColor = StandardHBC
                Else
                    With .Items(CurrentItemIndex)
                        elbList.HighlightTextColor = .Color
                        elbList.HighlightBackColor = .BackColor
                    End With
                End If
                ' Refresh redraws the list with the new highlight colours.
                .Refresh()
                If MostRecentControl Is elbList OrElse MostRecentControl Is pgItemTemplate Then MostRecentControl.Select()
            End If
        End With
    End Sub

    Private Sub elbList_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles elbList.Enter
        MostRecentControl = elbList
    End Sub

    Private Sub btnAddItem_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddItem.Enter, btnCancel.Enter, btnOk.Enter, btnRemoveItem.Enter
        ' The Enter handlers of these buttons record them here, so chkHighlightItem leaves focus
        ' alone afterwards.
        MostRecentControl = sender
    End Sub

    Private Sub SetGridAndMenu(Optional ByVal UpdatingGrid As Boolean = True)
        ' Needs both an undo stack and a current item; otherwise only the highlight step below
        ' runs.
        If Me.CustomTypeUndoStack IsNot Nothing AndAlso CurrentItemIndex > -1 Then
            With CustomTypeUndoStack
                If UpdatingGrid Then
                    Try
                        ' The grid gets a copy, so grid edits do not touch the stack's value until
                        ' they are committed through UpdateItemValue. If this fails, the grid is
                        ' disabled.
                        pgItemTemplate.SelectedObject = .CurrentValue.Copy
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                        pgItemTemplate.Enabled = False
                    End Try
                    pgItemTemplate.RefreshTabs(System.ComponentModel.PropertyTabScope.Document)
                    mnuUndo.Enabled = .CanUndo
                    mnuRedo.Enabled = .CanRedo
                End If
            End With
        End If

        'Highlight correct item in the list here
        chkHighlightItem_CheckedChanged(chkHighlightItem, New EventArgs)
    End Sub

    'SetControls enables/disables the buttons, menu items and property grid for the current selection
    Private Sub SetControls()
        With elbList
            Dim NewItemSelected As Boolean = False
            If Not AreUpdatingList Then
                ' A changed index is what marks a new item and triggers a fresh undo stack below.
                If CurrentItemIndex <> .SelectedIndex Then
                    NewItemSelected = True
                    CurrentItemIndex = .SelectedIndex
                End If

                'Only selecting -1 when the list will be empty
                If CurrentItemIndex > -1 Then .TopIndex = CurrentItemIndex
            End If

            Dim Count As Integer = .Items.Count

            Dim AreItems As Boolean = (Count > 0)
            Dim AreItemsAndValidSelection As Boolean = AreItems AndAlso CurrentItemIndex > -1
            btnMoveUp.Enabled = AreItemsAndValidSelection AndAlso CurrentItemIndex > 0
            mnuMoveUp.Enabled = btnMoveUp.Enabled
            btnMoveDown.Enabled = AreItemsAndValidSelection AndAlso CurrentItemIndex < Count - 1
            mnuMoveDown.Enabled = btnMoveDown.Enabled
            btnRemoveItem.Enabled = AreItems 'Use AreItems because a selection may not exist, but there is still at least 1 item to remove
            mnuRemoveItem.Enabled = btnRemoveItem.Enabled
            mnuGoToGrid.Enabled = AreItemsAndValidSelection
            pgItemTemplate.Enabled = AreItemsAndValidSelection

            ' Focus is checked before the grid is refreshed, because refreshing the grid may take
            ' focus away from the list.
            Dim ListHasFocus As Boolean = Me.ActiveControl Is elbList

            If Not AreUpdatingList Then
                If AreItemsAndValidSelection Then
                    If NewItemSelected Then
                        ' The undo stack starts from the newly selected item's value with a depth
                        ' of 100, and its InitialValue is what the Original menus restore.
                        Dim NewIT As New ItemTemplate(.Items(CurrentItemIndex))
                        Me.CustomTypeUndoStack = New CustomTypeUndoStack(Of ItemTemplate)(NewIT, 100)
                    End If
                    pgItemTemplate.ExpandAllGridItems()
                Else
                    ' With no valid selection, the grid is cleared and the reset and undo menus
                    ' have no stack to act on.
                    Me.CustomTypeUndoStack = Nothing
                    pgItemTemplate.SelectedObject = Nothing
                End If
                If ListHasFocus Then .Select()
                SetGridAndMenu()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Replaces the current list entry with CurrentIT's item form, records the change on the undo
    ''' stack unless UndoOrRedo is True, and then calls SetControls. The index is unchanged, so the
    ''' existing undo stack is kept and the grid is reloaded with a copy.
    ''' </summary>
    Private Sub UpdateItemValue(ByVal CurrentIT As ItemTemplate, Optional ByVal UndoOrRedo As Boolean = False)
        If CurrentItemIndex > -1 Then
            With elbList
                AreUpdatingList = True
                Try
                    IsCollectionChanged = True
                    With .Items
                        ' The entry is replaced by RemoveAt followed by Insert, with
                        ' AreUpdatingList set so the list does not treat these as selection
                        ' changes.
                        .RemoveAt(CurrentItemIndex)
                        .Insert(CurrentItemIndex, CurrentIT.ToItemInfo)
                    End With
                    If Not UndoOrRedo Then Me.CustomTypeUndoStack.SetNewValue(CurrentIT)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
                ' The same index is selected again while the flag is still set, so no selection
                ' event reloads the item.
                .SelectedIndex = CurrentItemIndex
                AreUpdatingList = False
                SetControls()
            End With
        End If
    End Sub
End Class
