Imports System.Windows.Forms.Design

''' <summary>
''' ExtListEditor.EditValue as a designer calls it, its dialog worked through its own buttons,
''' menu items and property grid.
''' </summary>
Public Class EditorTests

    ''' <summary>
    ''' A host's editor service: shows the dialog, lets the test work it, and answers what its
    ''' buttons decided.
    ''' </summary>
    Private Class Host
        Implements IServiceProvider, IWindowsFormsEditorService
        ''' <summary>
        ''' Work is the test's script for the dialog. It is run once the dialog is up, and its
        ''' clicks decide the DialogResult.
        ''' </summary>
        Private ReadOnly Work As Action(Of frmListCollection)
        Public Sub New(ByVal Work As Action(Of frmListCollection))
            Me.Work = Work
        End Sub
        ''' <summary>
        ''' Only the editor service is offered. Any other service request gets Nothing.
        ''' </summary>
        Public Function GetService(ByVal ServiceType As Type) As Object Implements IServiceProvider.GetService
            Return If(ServiceType Is GetType(IWindowsFormsEditorService), Me, Nothing)
        End Function
        ''' <summary>
        ''' The dialog is shown without a modal loop, so the test keeps control. DoEvents lets its
        ''' load work finish before Work drives it, and the DialogResult its buttons set is returned
        ''' as a modal call would return it.
        ''' </summary>
        Public Function ShowDialog(ByVal Dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            Dialog.Show()
            Application.DoEvents()
            Work(DirectCast(Dialog, frmListCollection))
            Return Dialog.DialogResult
        End Function
        ''' <summary>
        ''' The drop-down members do nothing; these tests use only ShowDialog.
        ''' </summary>
        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
        End Sub
        Public Sub DropDownControl(ByVal Control As Control) Implements IWindowsFormsEditorService.DropDownControl
        End Sub
    End Class

    ''' <summary>
    ''' Sets a row of the grid as typing into it does (Mono's grid entry).
    ''' </summary>
    Private Sub SetInGrid(ByVal Grid As PropertyGrid, ByVal Label As String, ByVal Value As Object)
        ' The search climbs from the selected row to the root, so a row under any category can be
        ' found.
        Dim Root As GridItem = Grid.SelectedGridItem
        While Root.Parent IsNot Nothing
            Root = Root.Parent
        End While
        Dim Row As GridItem = Find(Root, Label)
        ' The row's own SetValue is invoked by reflection, whether public or not. The value
        ' therefore reaches the template object through the grid, as an edit typed into the row
        ' does.
        Row.GetType().GetMethod("SetValue", Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Row, New Object() {Value, Nothing})
    End Sub

    ''' <summary>
    ''' Depth-first search by label, returning the first match in tree order, or Nothing if no row
    ''' has that label.
    ''' </summary>
    Private Function Find(ByVal Item As GridItem, ByVal Label As String) As GridItem
        If Item.Label = Label Then Return Item
        Return Item.GridItems.Cast(Of GridItem)().Select(Function(i) Find(i, Label)).FirstOrDefault(Function(i) i IsNot Nothing)
    End Function

    ''' <summary>
    ''' A context menu item clicked with the mouse, as the menu reports it.
    ''' </summary>
    Private Sub ClickMenu(ByVal Menu As ContextMenuStrip, ByVal Item As ToolStripItem)
        ' OnItemClicked is raised on the ToolStrip base, so the handlers on the menu's ItemClicked
        ' event run as for a click.
        GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Menu, New Object() {New ToolStripItemClickedEventArgs(Item)})
    End Sub

    <Fact>
    Public Sub TheDialogEditsTheItemsAndOkReturnsThemAsANewCollection()
        ' Navy is the control's colour, which mnuDefaultColor later puts back on an item.
        Dim Target As New ExtListBox With {.Name = "Target", .ForeColor = Color.Navy}
        Using ShowOnForm(Target)
            Target.InitialListItems = New ItemInfoCollection(Target, New ItemInfo() {New ItemInfo("one"), New ItemInfo("two")})
            Dim Original As ItemInfoCollection = Target.InitialListItems
            Dim Result As Object = New ExtListEditor().EditValue(Nothing, New Host( _
                Sub(Dialog)
                    With Dialog
                        ' The title is built from the control's name and its type.
                        Assert.Equal("Items for Target(ExtListBox)", .Text)
                        ' The new item is empty and lands at index 1, between the two items, and
                        ' the grid then edits it.
                        .btnAddItem.PerformClick()
                        Assert.Equal(New Object() {"one", "", "two"}, Values(.elbList))
                        ' Each grid edit goes straight into list item 1. These two edits are also
                        ' the two steps the undo history holds.
                        SetInGrid(.pgItemTemplate, "Value", "three")
                        SetInGrid(.pgItemTemplate, "Color", Color.Red)
                        Assert.Equal(New Object() {"one", "three", "two"}, Values(.elbList))
                        Assert.Equal(Color.Red, .elbList.Items.ItemInfo(1).Color)
                        ' A right-click on the grid's rows opens the dialog's own menu; Mono's grid menu
                        ' would hold the test in its modal loop.
                        Assert.Null(.pgItemTemplate.ContextMenu)
                        ' The grid view is a private field. The message goes to its handle with
                        ' the screen point packed as Y in the high word and X in the low word.
                        Dim View As Control = CType(GetType(PropertyGrid).GetField("property_grid_view", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(.pgItemTemplate), Control)
                        Dim At As Point = View.PointToScreen(New Point(10, 10))
                        SendAsMono(View.Handle, &H7B, View.Handle, New IntPtr(At.Y << 16 Or At.X))
                        Assert.True(.ctmItemTemplate.Visible)
                        .ctmItemTemplate.Close()
                        ' The first undo reverts the later edit (Color), and the second reverts
                        ' Value to "". After that, Undo is disabled, so the history held exactly
                        ' those two steps. Two redos reapply both.
                        .mnuUndo.PerformClick()
                        Assert.Equal(.elbList.ForeColor, .elbList.Items.ItemInfo(1).Color)
                        .mnuUndo.PerformClick()
                        Assert.Equal("", .elbList.Items.Item(1))
                        Assert.False(.mnuUndo.Enabled)
                        .mnuRedo.PerformClick()
                        .mnuRedo.PerformClick()
                        Assert.Equal(Color.Red, .elbList.Items.ItemInfo(1).Color)
                        ' The default colour is the list's ForeColor, Navy from the target.
                        .mnuDefaultColor.PerformClick()
                        Assert.Equal(Color.Navy, .elbList.Items.ItemInfo(1).Color)
                        ' The original value is the "" the item had when added. Undo brings back
                        ' "three", so menu resets are undoable steps like grid edits.
                        .mnuOriginalValue.PerformClick()
                        Assert.Equal("", .elbList.Items.Item(1))
                        .mnuUndo.PerformClick()
                        Assert.Equal("three", .elbList.Items.Item(1))
                        ' The reset covers value and colour in one step, and a single undo
                        ' restores the value.
                        .mnuDefaultAll.PerformClick()
                        Assert.Equal("", .elbList.Items.Item(1))
                        Assert.Equal(Color.Navy, .elbList.Items.ItemInfo(1).Color)
                        .mnuUndo.PerformClick()
                        Assert.Equal("three", .elbList.Items.Item(1))

                        ' With highlighting off, item 1's back colour equals the list's
                        ' HighlightBackColor.
                        .chkHighlightItem.Checked = False
                        Assert.Equal(.elbList.Items.ItemInfo(1).BackColor, .elbList.HighlightBackColor)
                        ' "three" moves from index 1 to 0. Each Move Down through the menu then
                        ' shifts it one place, ending at index 2.
                        .btnMoveUp.PerformClick()
                        Assert.Equal(New Object() {"three", "one", "two"}, Values(.elbList))
                        ClickMenu(.ctmItemList, .mnuMoveDown)
                        Assert.Equal(New Object() {"one", "three", "two"}, Values(.elbList))
                        ClickMenu(.ctmItemList, .mnuMoveDown)
                        Assert.Equal(New Object() {"one", "two", "three"}, Values(.elbList))
                        ' Removing the item at index 2 leaves {"one", "two"}, which OK then
                        ' returns.
                        .btnRemoveItem.PerformClick()
                        .btnOk.PerformClick()
                    End With
                End Sub), Original)
            ' The result is a new collection, not the one passed in. It and every item in it
            ' belong to the target control.
            Dim Edited As ItemInfoCollection = Assert.IsType(Of ItemInfoCollection)(Result)
            Assert.NotSame(Original, Edited)
            Assert.Equal(New Object() {"one", "two"}, Edited.Select(Function(i) i.Value))
            Assert.Same(Target, Edited.ExtControl)
            Assert.All(Edited, Sub(i) Assert.Same(Target, i.ExtControl))
        End Using
    End Sub

    <Fact>
    Public Sub CancelAndAnUnchangedOkReturnTheCollectionPassedInAndOthersAreRefused()
        Dim Target As New ExtComboBox
        Using ShowOnForm(Target)
            Dim Original As New ItemInfoCollection(Target, New ItemInfo() {New ItemInfo("one")})
            Dim Editor As New ExtListEditor()
            ' Work here is an add, a grid edit and a remove, after which Undo is disabled. Cancel
            ' then returns the very collection passed in.
            Assert.Same(Original, Editor.EditValue(Nothing, New Host(Sub(Dialog)
                                                                         Dialog.btnAddItem.PerformClick()
                                                                         ' Removing the first item puts the next one, now first, in the grid.
                                                                         Dialog.elbList.SelectedIndex = 0
                                                                         SetInGrid(Dialog.pgItemTemplate, "Value", "uno")
                                                                         Dialog.btnRemoveItem.PerformClick()
                                                                         Assert.Equal("", DirectCast(Dialog.pgItemTemplate.SelectedObject, ItemTemplate).Value)
                                                                         Assert.False(Dialog.mnuUndo.Enabled)
                                                                         Dialog.btnCancel.PerformClick()
                                                                     End Sub), Original))
            ' OK with nothing changed also returns the same instance.
            Assert.Same(Original, Editor.EditValue(Nothing, New Host(Sub(Dialog) Dialog.btnOk.PerformClick()), Original))

            ' This host throws if the dialog is ever opened.
            Dim Refuses As New Host(Sub(Dialog) Throw New InvalidOperationException("no dialog may open"))
            Assert.Throws(Of InvalidOperationException)(Function() Editor.EditValue(Nothing, Refuses, Nothing))
            ' A plain List is refused with a cast error, so the dialog never opens.
            Assert.Throws(Of InvalidCastException)(Function() Editor.EditValue(Nothing, Refuses, New List(Of ItemInfo)))
            Target.DataSource = New String() {"a"}
            ' For a data-bound control the message names the data source. This tells the editor's
            ' refusal apart from the host's "no dialog may open".
            Dim ex As Exception = Assert.Throws(Of InvalidOperationException)(Function() Editor.EditValue(Nothing, Refuses, Original))
            Assert.Contains("data source", ex.Message)
        End Using
    End Sub
End Class
