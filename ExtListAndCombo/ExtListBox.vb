Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Public Class ExtListBox : Inherits ListBox
    <DllImport("User32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function
    Private Const LB_GETCARETINDEX As Integer = &H19F                  'LB_GETCARETINDEX = 415
    Private Const LB_SETCARETINDEX As Integer = &H19E                  'LB_SETCARETINDEX = 414
    Private elbDataSource As Object = Nothing
#Region "Initialization"
    Public Sub New()
        'Initialize collection objects
        elbObjectCollection = New ObjectCollection(Me)
        elbInitialListItems = New ItemInfoCollection(Me)
        elbIntegerCollection = New IntegerCollection(Me)
        elbSelectedIndexCollection = New SelectedIndexCollection(Me)
        elbSelectedObjectCollection = New SelectedObjectCollection(Me)
        elbDisplayMode = DisplayMode.ShowImageAndText
        MyBase.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        elbDefaultImage = Nothing
        ' The starting height is cached so CheckForNewItemHeight can tell later when the base
        ' height changes.
        elbItemHeight = MyBase.ItemHeight

        'Set up image information (in case of testing within development environment)
        SetImageInfo(elbItemHeight, elbImageSize, elbImagePadding)
    End Sub
#End Region
#Region "Overridden base properties"
    <Description("Indicates the property to display for the items in this control."), Category("Data"), _
        TypeConverter("System.Windows.Forms.Design.DataMemberFieldConverter, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> _
    Public Shadows Property DisplayMember() As String
        Get
            Return elbDisplayMember
        End Get
        Set(ByVal value As String)
            'Save old value of display-member property
            Dim oldDisplayMember As String = elbDisplayMember

            'Get new value of display-member property (after removing unsafe characters)
            elbDisplayMember = GetNewDisplayMember(Me, value)

            'Drop each item's cached text on a change, so that it is worked out again from the new member, before any re-sort below
            If value <> oldDisplayMember Then
                For Each Info As ItemInfo In Items.ToArray()
                    Info.DisplayString = Nothing
                Next
            End If

            'See if a data source was previously established
            Dim hadDataSource As Boolean = elbDataSource IsNot Nothing

            Try
                'See if some items are present and display-member property has changed
                If Items.Count > 0 AndAlso elbDisplayMember <> oldDisplayMember Then
                    'If so, set flag for more efficient change to display-member property...
                    elbSettingDisplayMember = True

                    'Save selection before changing display-member property of items
                    Dim selection As Object = SelectedItem

                    'Get the list of items
                    With Items
                        'Set DataSource to Nothing in case it's set
                        If hadDataSource Then MyBase.DataSource = Nothing

                        'Sort items if necessary
                        If MyBase.Sorted Then
                            ' Turning Sorted off and on again makes the base list sort once more
                            ' using the display text of the new member.
                            MyBase.Sorted = False
                            MyBase.Sorted = True
                        End If

                        'Reset the data source in case it had been set
                        If hadDataSource Then MyBase.DataSource = .ToArray
                    End With

                    'No longer changing display-member property
                    elbSettingDisplayMember = False

                    'Restore selection if any
                    If selection IsNot Nothing Then SelectedItem = selection
                End If
            Finally
                'Always clear the data source reference if it's not set after any changes (can set via setDataSource method)
                If MyBase.DataSource Is Nothing AndAlso hadDataSource Then elbDataSource = Nothing

                'No longer changing display-member property
                elbSettingDisplayMember = False

                'Save new value of display-member property
                elbDisplayMember = value

                'Notify of change if necessary, after redrawing
                If elbDisplayMember <> oldDisplayMember Then
                    Invalidate()
                    OnDisplayMemberChanged(New EventArgs())
                End If
            End Try
        End Set
    End Property
    Private elbDisplayMember As String = ""
    <Description("Indicates the property to use as the actual value for the items in the control."), Category("Data")> _
    Public Shadows Property ValueMember() As String
        Get
            Return elbValueMember
        End Get
        Set(ByVal value As String)
            'Notify of change if value member has changed
            If value <> elbValueMember Then
                elbValueMember = value
                OnValueMemberChanged(New EventArgs())
                ' The selected value comes from the value member, so a change to the member is
                ' also reported as a change of the selected value.
                OnSelectedValueChanged(New EventArgs())
            End If
        End Set
    End Property
    Private elbValueMember As String = ""
    Private Sub CheckForNewItemHeight()
        If MyBase.ItemHeight = elbItemHeight Then Exit Sub

        'Record new item height
        elbItemHeight = MyBase.ItemHeight

        'If designing, appropriately determine image info
        If DesignMode Then
            SetImageInfo(elbItemHeight, elbImageSize, elbImagePadding)
        End If
    End Sub
#End Region
#Region "Implementation of properties"
    <Description("Value of selected item."), Category("Data"), Browsable(False)> _
    Public Shadows Property SelectedValue() As Object
        Get
            With Items
                If .Count = 0 OrElse SelectedIndex = -1 Then Return Nothing

                Return GetSelectedValue(.ItemInfo(SelectedIndex))
            End With
        End Get
        Set(ByVal value As Object)
            With Items
                If .Count = 0 Then Exit Property
                If value IsNot Nothing AndAlso SelectedIndex > -1 AndAlso value.Equals(GetSelectedValue(.ItemInfo(SelectedIndex))) Then Exit Property
                ' Nothing clears the selection only when formatting is enabled; otherwise Nothing
                ' is ignored.
                If value Is Nothing AndAlso FormattingEnabled Then
                    SelectedIndex = -1
                ElseIf value IsNot Nothing Then
                    ' The first item whose value equals the given value is selected. If none
                    ' matches, the selection is cleared.
                    For i As Integer = 0 To .Count - 1
                        If value.Equals(GetSelectedValue(.ItemInfo(i))) Then
                            SelectedIndex = i
                            Exit Property
                        End If
                    Next
                    SelectedIndex = -1
                End If
            End With
        End Set
    End Property
    <Description("Indicates the list this control will use to get its items."), Category("Data"), Bindable(True)> _
    Public Shadows Property DataSource() As Object
        Get
            ' This returns the object given to SetDataSource, not the ItemInfo array the base
            ' control is bound to.
            Return elbDataSource
        End Get
        Set(ByVal value As Object)
            SetDataSource(value)
        End Set
    End Property
    <Description("Binding context (ignored in this version)."), Category("Data"), Browsable(False)> _
    Public Shadows ReadOnly Property BindingContext() As Boolean
        Get
            ' These hide the base members behind a constant, so code using ExtListBox sees no
            ' binding context or bindings.
            Return False
        End Get
    End Property
    <Description("Data bindings (ignored in this version)."), Category("Data"), Browsable(False)> _
    Public Shadows ReadOnly Property DataBindings() As Boolean
        Get
            Return False
        End Get
    End Property

    '##################################################################
    'Initial list items property
    '##################################################################
    <Description("The items in the combo box."), Category("Data"), _
        Editor(GetType(ExtListEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        DisplayName("Items"), EditorBrowsable(ComponentModel.EditorBrowsableState.Never), Browsable(True)> _
    Public Property InitialListItems() As ItemInfoCollection
        Get
            'Just return class value -- set only to empty collection and at initial value setting (property initialized to new object in any case)
            Return elbInitialListItems
        End Get
        Set(ByVal value As ItemInfoCollection)
            ' At run time the list may only be replaced while it is empty. At design time the
            ' editor can replace it at any time.
            With Items
                'Do not allow changes to list if it's populated at run-time
                If .Count > 0 AndAlso Not DesignMode Then Throw New MemberAccessException( _
                    "Property is read-only at run-time when list is populated!")

                'Record a copy of the initial list items
                If value IsNot Nothing Then
                    ' A new collection is always built from the value, so later changes to the
                    ' caller's collection do not reach this list.
                    elbInitialListItems = New ItemInfoCollection(Me, value)
                Else
                    elbInitialListItems = New ItemInfoCollection(Me)
                End If

                'Record and set the default list items (if changed or not designing)
                If elbInitialListItems.IsChanged OrElse Not DesignMode Then
                    .Clear()
                    .AddRange(elbInitialListItems.ToArray)
                End If
            End With
        End Set
    End Property
    Private elbInitialListItems As New ItemInfoCollection(Me)
#End Region
#Region "Extended properties"
    <Description("The items in the list box."), Category("Data"), Bindable(True), Browsable(False), ListBindable(False)> _
    Public Shadows ReadOnly Property Items() As ObjectCollection
        Get
            Return elbObjectCollection
        End Get
    End Property
    Private ReadOnly elbObjectCollection As ObjectCollection
    <Description("Item selected in list and its graphical data."), Category("Data"), Bindable(True), Browsable(False)> _
    Public Property SelectedItemInfo() As ItemInfo
        Get
            With Items

                'Return nothing if no items or no selected item
                If .Count = 0 Then Return Nothing
                Dim selection As Integer = SelectedIndex
                If selection = -1 Then Return Nothing

                'Return selected item
                Return .ItemInfo(selection)

            End With
        End Get
        Set(ByVal value As ItemInfo)
            'Select the item holding this ItemInfo; Nothing and items not in the list leave the selection
            If value Is Nothing Then Exit Property
            Dim index As Integer = MyBase.Items.IndexOf(value)
            If index > -1 Then SelectedIndex = index
        End Set
    End Property
    <Description("Item selected in list."), Category("Data"), Bindable(True), Browsable(False)> _
    Public Shadows Property SelectedItem() As Object
        Get
            With Items

                'Return nothing if no items or no selected item defined
                If .Count = 0 Then Return Nothing
                Dim selection As Integer = SelectedIndex
                If selection = -1 Then Return Nothing

                'Get and return selected item
                Return .Item(selection)

            End With
        End Get
        Set(ByVal value As Object)
            'Return if no items or new item not set
            With Items
                ' Nothing and values not in the list are ignored, and the current selection stays.
                If .Count = 0 OrElse value Is Nothing Then Exit Property

                'When new item set, set index of item
                Dim index As Integer = .IndexOf(value)
                If index > -1 Then SelectedIndex = index
            End With
        End Set
    End Property
    <Description("List of selected items."), Category("Data"), Bindable(True), Browsable(False)> _
    Public Shadows ReadOnly Property SelectedItems() As SelectedObjectCollection
        Get
            Return elbSelectedObjectCollection
        End Get
    End Property
    Private ReadOnly elbSelectedObjectCollection As SelectedObjectCollection
    <Description("List of indexes of selected items."), Category("Data"), Bindable(True), Browsable(False)> _
    Public Shadows ReadOnly Property SelectedIndices() As SelectedIndexCollection
        Get
            Return elbSelectedIndexCollection
        End Get
    End Property
    Private ReadOnly elbSelectedIndexCollection As SelectedIndexCollection
#End Region
#Region "Properties referring to selected item and caret index"
    <Description("Gets or sets index of list-box caret."), Category("Behavior"), Browsable(False)> _
    Public Property CaretIndex() As Integer
        Get
            'Return caret index (for multi-selection list box) or selected index if only one item allowed selection
            elbCaretIndex = GetCaretIndex()
            Return elbCaretIndex
        End Get
        Set(ByVal value As Integer)
            'Set index for single-select list box
            If Items.Count = 0 Then
                elbCaretIndex = -1
                Exit Property
            End If
            ' Single-select lists and -1 map straight to SelectedIndex. A value of -1 in a
            ' multi-select list clears the selection too.
            If SelectionMode = SelectionMode.One OrElse value = -1 Then
                SelectedIndex = value
                Exit Property
            End If
            ' Without a handle no message can be sent, so only the cached index is reset.
            If Not IsHandleCreated Then
                elbCaretIndex = -1
                Exit Property
            End If

            '### Set index for multi-select list box; also to get index, see GetCaretIndex (below)
            If value < 0 OrElse value >= Items.Count Then Throw New ArgumentOutOfRangeException("Invalid index for caret!")
            ' Moving the caret does not change the selection. OnSelectedIndexChanged is raised by
            ' hand so CaretIndexChanged can compare and fire.
            SendMessage(Handle, LB_SETCARETINDEX, value, 0)
            OnSelectedIndexChanged(New System.EventArgs())
        End Set
    End Property
    Private Function GetCaretIndex() As Integer
        'Return -1 if no items, selected index for single-select, or computed caret index for multi-select list
        If Items.Count = 0 Then Return -1
        ' A single-select list with nothing selected falls through to asking the native control
        ' for its caret.
        If SelectionMode = Windows.Forms.SelectionMode.One AndAlso SelectedIndex > -1 Then Return SelectedIndex
        If IsHandleCreated Then Return SendMessage(Handle, LB_GETCARETINDEX, 0, 0)
        Return -1
    End Function
    <Description("Controls whether list items are sorted."), Category("Behavior")> _
    Public Shadows Property Sorted() As Boolean
        Get
            Return MyBase.Sorted
        End Get
        Set(ByVal value As Boolean)
            ' The base ListBox will not change Sorted while a DataSource is attached. So the
            ' source is detached, the sort is changed, and the current items are attached again as
            ' an ItemInfo array, with notifications held back by the flag.
            If elbDataSource IsNot Nothing Then
                Try
                    'Suppress notifications while the data source is re-established
                    elbSettingSelectedValue = True
                    With Items
                        MyBase.DataSource = Nothing
                        MyBase.Sorted = value
                        MyBase.DataSource = .ToArray
                    End With
                Finally
                    'Clear the data source reference if it's not set after the change
                    If MyBase.DataSource Is Nothing AndAlso elbDataSource IsNot Nothing Then elbDataSource = Nothing
                    elbSettingSelectedValue = False
                End Try
            Else
                MyBase.Sorted = value
            End If
        End Set
    End Property
#End Region
#Region "Controlling appearance of list items"
    <Description("Specifies whether to horizontally align text")> _
    <Category("Behavior")> _
    Public Property AlignText() As Boolean
        Get
            Return elbAlignText
        End Get
        Set(ByVal value As Boolean)
            elbAlignText = value
        End Set
    End Property
    Private elbAlignText As Boolean = True
    Private Function GetTextOffset() As Integer
        'Get the item collection and return -1 if empty or text should not be aligned
        With Items
            ' -1 tells the caller not to align text. Otherwise every text starts past the widest
            ' image. Example: images 16 and 24 wide with padding 2 on each side give an offset of
            ' 28.
            If .Count = 0 OrElse Not elbAlignText Then Return -1

            'Sets item height if the list is in fixed height mode, else set to auto mode
            Dim heightSetting As Integer
            If DrawMode = DrawMode.UseFixedHeight Then
                heightSetting = elbItemHeight
            Else
                heightSetting = -1 'Auto setting
            End If

            'Get the maximum width of the item images 
            Dim imagewidth As Integer = 0
            Dim desiredSize As Size = elbImageSize
            For i As Integer = 0 To .Count - 1
                desiredSize = GetDesiredImageSize(.ItemInfo(i).Image, elbImageSize, elbImagePadding, heightSetting)
                imagewidth = Math.Max(imagewidth, desiredSize.Width)
            Next

            'Add left and right padding to get the offset
            imagewidth += elbImagePadding.Left + elbImagePadding.Right

            'Return the offset
            Return imagewidth

        End With
    End Function

    '##################################################################
    'Possibly expands width of list items to support any wider tab offsets
    '##################################################################
    Private Sub MeasureEntry(ByVal e As MeasureItemEventArgs)
        'Handle graphics results in units of pixels
        e.Graphics.PageUnit = GraphicsUnit.Pixel

        'Return if there are no list items or the index is not in the (or a) collection range
        With Items
            If e.Index < 0 OrElse e.Index >= .Count Then Exit Sub

            '### Initialize listbox and working graphical information and resources
            'Set the basic multiline text output format
            Dim formatter As New StringFormat(StringFormatFlags.NoWrap)

            'We need to set the display text for the items if this is not a formatted listbox
            If Not FormattingEnabled Then .ItemInfo(e.Index).DisplayString = .ItemInfo(e.Index).ToString()

            '### Get and record the current listbox margins (boundaries of the area within which text (and images) can be drawn)
            Dim heightSetting As Integer
            If DrawMode = DrawMode.UseFixedHeight Then
                heightSetting = elbItemHeight
            Else
                heightSetting = -1 'Auto setting
            End If

            'Get the text offset
            'Set bounds and measure the images and text -- styling the text if set by the user
            MeasureImageAndText( _
                e, .ItemInfo(e.Index), GetTextOffset(), elbImageSize, elbImagePadding, heightSetting, formatter, elbDisplayMode)
            formatter.Dispose()
        End With
    End Sub
#End Region
#Region "Defining item colors"
    <Description("Color for list-item text when highlighted."), Category("Appearance")> _
    Public Property HighlightTextColor() As Color
        Get
            Return elbHighlightTextBrush.Color
        End Get
        Set(ByVal value As Color)
            elbHighlightTextBrush = New SolidBrush(value)
        End Set
    End Property
    Private elbHighlightTextBrush As SolidBrush = CType(SystemBrushes.HighlightText, SolidBrush)
    <Description("Color for list-item background when highlighted."), Category("Appearance")> _
    Public Property HighlightBackColor() As Color
        Get
            Return elbHighlightBackgroundBrush.Color
        End Get
        Set(ByVal value As Color)
            elbHighlightBackgroundBrush = New SolidBrush(value)
        End Set
    End Property
    Private elbHighlightBackgroundBrush As SolidBrush = CType(SystemBrushes.Highlight, SolidBrush)
#End Region
#Region "Handling changes to item height and display member (text property display)"
    Private elbSettingDisplayMember As Boolean = False
    Private elbSettingSelectedValue As Boolean = False
#End Region
#Region "Implementation of methods"
    Public Overrides Sub Refresh()
        ' Nothing is redrawn until the handle exists. Setters that call Refresh can therefore run
        ' before the control is shown.
        If IsHandleCreated Then MyBase.Refresh()
    End Sub

    '##################################################################
    'Set data source for listbox, including list images, fonts, colors,
    'and background colors (color for background not filled by drawn item)
    '##################################################################
    Public Shadows Sub SetDataSource( _
        ByVal DataSource As Object, ByVal Optional Images As Object = Nothing, _
        ByVal Optional Fonts As Object = Nothing, ByVal Optional Colors As Object = Nothing, _
        ByVal Optional BackColors As Object = Nothing)

        ' A null source clears the binding and also resets the display member to empty.
        If DataSource Is Nothing Then

            'Clear data source and display member
            MyBase.DataSource = Nothing
            elbDisplayMember = ""

        Else

            'Get data source list -- which must exist
            Dim dataSourceList As IList = GetDataSourceList(DataSource)

            'Get item list from data source
            Dim sourceItems(dataSourceList.Count - 1) As Object
            ' The source is copied into an array, so later changes to the source list are not
            ' shown until SetDataSource is called again.
            For i As Integer = 0 To dataSourceList.Count - 1
                sourceItems(i) = dataSourceList(i)
            Next

            'Create extended list-item data from data-source items and best available image/font/color/background-color info
            Dim itemInfoList As ItemInfo() = GetNormalizedItemInfoList( _
                Me, sourceItems, Images, Fonts, Colors, BackColors)

            'Set the data source for extended list-item data
            MyBase.DataSource = itemInfoList

        End If

        'Save the original data source
        elbDataSource = DataSource

    End Sub

    '##################################################################
    'Add methods to find text strings in (or near) the text of secondary list-box items
    '##################################################################
    Public Shadows Function GetItemText(ByVal item As Object) As String
        'Get the display string for the given list-box item
        Return Items.ItemInfo(Items.IndexOf(item)).DisplayString
    End Function

    '##################################################################
    'Redefines FindString to find item nearby the item with the specified index
    '(to handle the anomaly where the find-string method skips over such items!)
    '##################################################################
    Public Shadows Function FindString(ByVal s As String, Optional ByVal index As Integer = -1) As Integer
        'Search from the start of the list if the index refers to the last item
        If index = Items.Count - 1 Then Return MyBase.FindString(s, -1)
        Return MyBase.FindString(s, index)
    End Function

    '##################################################################
    'Redefines FindStringExact to find item nearby the item with the specified index
    '(to handle the anomaly where the find-string-exact method skips over such items!)
    '##################################################################
    Public Shadows Function FindStringExact(ByVal s As String, Optional ByVal index As Integer = -1) As Integer
        'Search from the start of the list if the index refers to the last item
        If index = Items.Count - 1 Then Return MyBase.FindStringExact(s, -1)
        Return MyBase.FindStringExact(s, index)
    End Function

    '##################################################################
    'Implements a better binary search of the sorted list
    '##################################################################
    Public Function FindStringBinarySearch(ByVal s As String, Optional ByVal Exact As Boolean = True) As Integer
        With Items

            'Initialize variables for binary search
            Dim itemcount As Integer = .Count
            Dim lowbound As Integer = 0
            Dim highbound As Integer = itemcount - 1
            Dim comparer As Integer, avgbound As Integer

            'Exit on empty list
            If itemcount = 0 Then Return -1

            'Set to search whole string if exact matching is enabled, otherwise set to search only a preset starting portion of each list item
            Dim stringlen As Integer
            ' With Exact the whole entry is compared (-1); otherwise only the first s.Length
            ' characters, so "ab" matches "abc". An empty or missing search string compares zero
            ' characters.
            If Exact Then
                stringlen = -1
            ElseIf String.IsNullOrEmpty(s) Then
                stringlen = 0
            Else
                stringlen = s.Length
            End If

            'Perform binary search and comparison of items
            While Not lowbound > highbound
                ' The midpoint rounds down, so with two items left item low is probed first.
                avgbound = (lowbound + highbound) \ 2

                'Compare item to search string
                comparer = CompareEntryToSearchString(.ItemInfo(avgbound), s, stringlen)

                'Perform search
                Select Case comparer
                    Case 0
                        's is found; for efficiency's sake, look just a little ways to see
                        'if any previous items also match (and if so, replace current item
                        'with this first match)
                        While avgbound > 0
                            If CompareEntryToSearchString(.ItemInfo(avgbound - 1), s, stringlen) _
                             <> 0 Then Exit While
                            avgbound -= 1
                        End While

                        'Return found index
                        Return avgbound

                    Case -1
                        'item is less than s; if present, s must come after item
                        lowbound = avgbound + 1

                    Case 1
                        'item is greater than s; if present, s must come before item
                        highbound = avgbound - 1

                End Select
            End While

            'Return NOT of location that the s would appear
            If comparer > 0 Then
                ' The result is the bitwise complement of the insertion point, so it is always
                ' negative when there is no match and the caller recovers the position with Not.
                ' Example: items "b", "d" and search "c" end with low 1, high 0, last probe at 1
                ' giving 1, so Not 1 = -2 and Not -2 = 1 is where "c" belongs.
                Return Not avgbound
            Else
                Return Not avgbound + 1
            End If

        End With
    End Function
#End Region

#Region "Selected item object collection"
    '''<summary>
    '''List of selected objects in one of the allowed selection modes
    '''</summary>
    Public Class SelectedObjectCollection : Inherits ListBox.SelectedObjectCollection
        Private ReadOnly elbExtListBox As ExtListBox
        ''' <summary>
        ''' This wraps the control's real SelectedItems, whose entries are ItemInfo wrappers; Item
        ''' unwraps them to Value.
        ''' </summary>
        Private Function BaseCollection() As ListBox.SelectedObjectCollection
            Return DirectCast(elbExtListBox, ListBox).SelectedItems
        End Function
        Public Sub New(ByVal ExtListBox As ExtListBox)
            MyBase.New(ExtListBox)
            Me.elbExtListBox = ExtListBox
        End Sub
        Public ReadOnly Shadows Property Count() As Integer
            Get
                Return BaseCollection.Count
            End Get
        End Property
        <Description("Object, image, font, and colors for selected list item"), Category("Data")> _
        Default Public Shadows ReadOnly Property ItemInfo(ByVal index As Integer) As ItemInfo
            Get
                Return CType(BaseCollection.Item(index), Global.ExtListAndCombo.ItemInfo)
            End Get
        End Property
        Public Shadows ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Return Me.ItemInfo(index).Value
            End Get
        End Property
        Public Shadows Sub Add(ByVal Item As Object)
            'Find the item among the main control's items
            Dim selection As ItemInfo = elbExtListBox.Items.ItemInfo(elbExtListBox.Items.IndexOf(Item))
            'Add the selection to the selected objects
            BaseCollection.Add(selection)
        End Sub
        Public Shadows Sub Remove(ByVal Item As Object)
            'Find the item among the main control's items
            Dim selection As ItemInfo = elbExtListBox.Items.ItemInfo(elbExtListBox.Items.IndexOf(Item))
            'Remove the item from the selected objects
            BaseCollection.Remove(selection)
        End Sub
        Public Shadows Sub Clear()
            BaseCollection.Clear()
        End Sub
        Public Shadows Function IndexOf(ByVal Item As Object) As Integer
            For i As Integer = 0 To Count - 1
                Dim selection As ItemInfo = Me.ItemInfo(i)
                If selection.Value.Equals(Item) Then Return i
            Next
            Return -1
        End Function
        Public Shadows Function Contains(ByVal Item As Object) As Boolean
            Return IndexOf(Item) > -1
        End Function
        Public Shadows Sub CopyTo(ByVal location() As Object, ByVal index As Integer)
            For i As Integer = 0 To Count - 1
                location(index + i) = Me.Item(i)
            Next
        End Sub
        Public Shadows Sub CopyTo(ByVal location() As ItemInfo, ByVal index As Integer)
            For i As Integer = 0 To Count - 1
                location(index + i) = Me.ItemInfo(i)
            Next
        End Sub
        Public Overloads Function ToArray() As ItemInfo()
            Dim array(Count - 1) As ItemInfo
            For i As Integer = 0 To Count - 1
                array(i) = ItemInfo(i)
            Next
            Return array
        End Function
    End Class
#End Region
#Region "Selected indices object collection"
    '''<summary>
    '''List of indices of selected items in one of the allowed selection modes
    '''</summary>
    Public Class SelectedIndexCollection : Inherits ListBox.SelectedIndexCollection
        Private ReadOnly elbExtListBox As ExtListBox
        ''' <summary>
        ''' This works on the control's real SelectedIndices, so every call reflects the selection
        ''' shown at that moment.
        ''' </summary>
        Private Function BaseCollection() As ListBox.SelectedIndexCollection
            Return DirectCast(elbExtListBox, ListBox).SelectedIndices
        End Function
        Public Sub New(ByVal ExtListBox As ExtListBox)
            MyBase.New(ExtListBox)
            Me.elbExtListBox = ExtListBox
        End Sub
        Public ReadOnly Shadows Property Count() As Integer
            Get
                Return BaseCollection.Count
            End Get
        End Property
        Default Public ReadOnly Shadows Property Item(ByVal index As Integer) As Integer
            Get
                Return BaseCollection.Item(index)
            End Get
        End Property
        Public Shadows Sub Add(ByVal index As Integer)
            BaseCollection.Add(index)
        End Sub
        Public Shadows Sub Remove(ByVal index As Integer)
            BaseCollection.Remove(index)
        End Sub
        Public Shadows Sub Clear()
            BaseCollection.Clear()
        End Sub
        Public Shadows Function Contains(ByVal index As Integer) As Boolean
            Return BaseCollection.Contains(index)
        End Function
        Public Shadows Function IndexOf(ByVal index As Integer) As Integer
            Return BaseCollection.IndexOf(index)
        End Function
        Public Shadows Sub CopyTo(ByVal location() As Integer, ByVal index As Integer)
            BaseCollection.CopyTo(location, index)
        End Sub
        Public Function ObjectCollectionIndexOf(ByVal index As Integer) As Integer
            'Get the index of the selected item (at a specific location in this collection that has already been identified) 
            'among the total item collection
            Return Me.Item(index)
        End Function
        Public Shadows Function ToArray() As Integer()
            'Get array of all index parameters for the list items
            Dim indexarray(Count - 1) As Integer
            For i As Integer = 0 To Count - 1
                indexarray(i) = Item(i)
            Next
            Return indexarray
        End Function
        
    End Class
#End Region
#Region "Object collection for extended listbox items"
    '''<summary>
    '''Collection of items for extended listbox, including support information for images, fonts, colors, and background colors
    '''</summary>
    Public Shadows Class ObjectCollection : Inherits ListBox.ObjectCollection
        Private ReadOnly elbExtListBox As ExtListBox
        Private Sub AdjustAnyHorizontalScrollbarAndTabs()
            'Reset the horizontal extent of the list when a new item is added or removed if user had not set value for horizontal extent (or it was invalid)
            With elbExtListBox
                ' Assigning -1 back to itself makes the HorizontalExtent setter measure every item
                ' again. An extent the user set explicitly is left untouched.
                If .HorizontalExtent = ExtListBox.DefaultHorizontalExtent Then .HorizontalExtent = ExtListBox.DefaultHorizontalExtent

                'Expand width of any tabs to support any wider items and preset tab spacing
                If .SpacingBetweenColumns > -1 Then .CustomTabOffsets.AlignTabs(.SpacingBetweenColumns)
            End With
        End Sub
        Private Function BaseCollection() As ListBox.ObjectCollection
            Return DirectCast(elbExtListBox, ListBox).Items
        End Function
        Public Sub New(ByVal ExtListBox As ExtListBox)
            MyBase.New(ExtListBox)
            Me.elbExtListBox = ExtListBox
        End Sub
        ''' <summary>
        ''' Clear acts on the owning control's item list, so building a collection this way empties
        ''' that list before adding the new items.
        ''' </summary>
        Public Sub New( _
            ByVal ExtListBox As ExtListBox, ByVal ItemCollection As ExtListBox.ObjectCollection, _
            ByVal Optional Images As Object = Nothing, ByVal Optional Fonts As Object = Nothing, _
            ByVal Optional Colors As Object = Nothing, ByVal Optional BackColors As Object = Nothing)

            MyBase.New(ExtListBox)
            Me.elbExtListBox = ExtListBox
            Clear()
            AddRange(ItemCollection, Images, Fonts, Colors, BackColors)

        End Sub
        Public Sub New(ByVal ExtListBox As ExtListBox, ByVal Items() As ItemInfo)
            MyBase.New(ExtListBox)
            Me.elbExtListBox = ExtListBox
            Clear()
            AddRange(Items)
        End Sub
        <Description("Object, image, font, and colors for list item"), Category("Data")> _
        Default Public Shadows Property ItemInfo(ByVal index As Integer) As ItemInfo
            Get
                Return CType(BaseCollection.Item(index), Global.ExtListAndCombo.ItemInfo)
            End Get
            Set(ByVal value As ItemInfo)
                'Set non-null properties to defaults if necessary
                value = GetNormalizedItemInfo(elbExtListBox, value)

                'Record the value for the given index
                BaseCollection.Item(index) = value

                'Adjust the extended width of list and spacing between columns if necessary
                AdjustAnyHorizontalScrollbarAndTabs()
            End Set
        End Property
        ''' <summary>
        ''' The base list stores ItemInfo wrappers, and reads unwrap them to the caller's Value.
        ''' </summary>
        Public Overrides Property Item(ByVal index As Integer) As Object
            Get
                Return ItemInfo(index).Value
            End Get
            Set(ByVal value As Object)
                'Replace the item with one holding the new value, keeping its image, font and colors
                Dim Old As ItemInfo = ItemInfo(index)
                ItemInfo(index) = New ItemInfo(value, Old.Image, Old.Font, Old.Color, Old.BackColor)
            End Set
        End Property

        Public ReadOnly Shadows Property Count() As Integer
            Get
                Return BaseCollection().Count
            End Get
        End Property
        Public Shadows Sub Clear()
            If Count > 0 Then
                BaseCollection.Clear()

                'Adjust the extended width of list and spacing between columns if necessary
                AdjustAnyHorizontalScrollbarAndTabs()
            End If
        End Sub
        Public Overloads Function Add(ByVal NewItem As ItemInfo) As Integer
            'Get the non-null parameters and add the list item
            NewItem = GetNormalizedItemInfo(elbExtListBox, NewItem)
            Dim result As Integer = BaseCollection.Add(NewItem)

            'Adjust the extended width of list and spacing between columns if necessary
            AdjustAnyHorizontalScrollbarAndTabs()

            'Return Result
            Return result
        End Function
        Public Overloads Function Add( _
            ByVal Value As Object, ByVal Optional Image As Image = Nothing, ByVal Optional Font As Font = Nothing, _
            ByVal Optional Color As Color = Nothing, ByVal Optional BackColor As Color = Nothing) As Integer

            'Create a new tuple from the item set and add the item
            Dim listitem As New ItemInfo(Value, Image, Font, Color, BackColor)
            Return Add(listitem)
        End Function
        Public Overloads Sub Insert(ByVal index As Integer, ByVal NewItem As ItemInfo)
            'Get the non-null parameters and insert the list item
            NewItem = GetNormalizedItemInfo(elbExtListBox, NewItem)
            BaseCollection.Insert(index, NewItem)

            'Adjust the extended width of list and spacing between columns if necessary
            AdjustAnyHorizontalScrollbarAndTabs()
        End Sub
        Public Overloads Sub Insert( _
            ByVal index As Integer, ByVal Value As Object, ByVal Optional Image As Image = Nothing, _
            ByVal Optional Font As Font = Nothing, ByVal Optional Color As Color = Nothing, _
            ByVal Optional BackColor As Color = Nothing)

            'Create a new tuple from the item set and insert the item
            Dim listitem As New ItemInfo(Value, Image, Font, Color, BackColor)
            Insert(index, listitem)
        End Sub
        Public Overloads Sub AddRange(ByVal NewItems() As ItemInfo)
            'Add the indicated tuples to list item info (including image, font, color, and background color properties)
            If NewItems Is Nothing OrElse NewItems.Length = 0 Then Exit Sub

            'Create items and invoke the listbox AddRange method
            NewItems = GetNormalizedItemInfoList(elbExtListBox, NewItems)
            BaseCollection.AddRange(NewItems)

            'Adjust the extended width of list and spacing between columns if necessary
            AdjustAnyHorizontalScrollbarAndTabs()

        End Sub
        Public Overloads Sub AddRange( _
            ByVal Values() As Object, ByVal Optional Images As Object = Nothing, _
            ByVal Optional Fonts As Object = Nothing, ByVal Optional Colors As Object = Nothing, _
            ByVal Optional BackColors As Object = Nothing)

            'Add the object values and set collection parameters
            Dim listitems() As ItemInfo = GetNormalizedItemInfoList( _
                elbExtListBox, Values, Images, Fonts, Colors, BackColors)

            'Add the list items
            AddRange(listitems)
        End Sub
        Public Overloads Sub AddRange( _
                ByVal ItemCollection As ListBox.ObjectCollection, _
                ByVal Optional Images As Object = Nothing, ByVal Optional Fonts As Object = Nothing, _
                ByVal Optional Colors As Object = Nothing, ByVal Optional BackColors As Object = Nothing)

            'Handle additions from two extended collections as the ordinary case
            If TypeOf ItemCollection Is ExtListBox.ObjectCollection Then
                Dim listitems() As ItemInfo
                listitems = CType(ItemCollection, ExtListBox.ObjectCollection).ToArray()
                AddRange(listitems)

            Else
                'Else add each object from the other collection
                Dim listitems(ItemCollection.Count - 1) As Object
                For i As Integer = 0 To ItemCollection.Count - 1
                    listitems(i) = ItemCollection.Item(i)
                Next

                AddRange(listitems, Images, Fonts, Colors, BackColors)
            End If
        End Sub
        Public Shadows Function Contains(ByVal ListItem As Object) As Boolean

            Return IndexOf(ListItem) > -1
        End Function
        Public Shadows Function IndexOf(ByVal ListItem As Object) As Integer

            ' Matching uses Value.Equals, so with duplicate values the first index is returned.
            For i As Integer = 0 To Count - 1
                If Me.ItemInfo(i).Value.Equals(ListItem) Then Return i
            Next

            'Return -1 if item not among the list items
            Return -1
        End Function
        Public Shadows Sub Remove(ByVal ListItem As Object)

            'Remove the item from the collection if it exists
            Dim index As Integer = IndexOf(ListItem)
            If index > -1 Then RemoveAt(index)
        End Sub
        Public Overloads Sub RemoveAt(ByVal Index As Integer)

            'Remove item from the (text and picture) collection
            BaseCollection.RemoveAt(Index)

            'Adjust the extended width of list and spacing between columns if necessary
            AdjustAnyHorizontalScrollbarAndTabs()

        End Sub
        Public Shadows Sub CopyTo(ByVal location() As Object, ByVal index As Integer)
            For i As Integer = 0 To Count - 1
                location(index + i) = Me.Item(i)
            Next
        End Sub
        Public Shadows Sub CopyTo(ByVal location() As ItemInfo, ByVal index As Integer)
            For i As Integer = 0 To Count - 1
                location(index + i) = Me.ItemInfo(i)
            Next
        End Sub
        Public Overloads Function ToArray() As ItemInfo()
            Dim array(Count - 1) As ItemInfo
            For i As Integer = 0 To Count - 1
                array(i) = ItemInfo(i)
            Next
            Return array
        End Function

    End Class
#End Region
#Region "Object collection for custom tab offsets (derived from ListBox)"
    '''<summary>
    '''A collection of int values indicating tab offsets on lines within the control
    '''</summary>
    Public Shadows Class IntegerCollection : Inherits ListBox.IntegerCollection           'Integer collection for custom tab offsets
        Private ReadOnly elbExtListBox As ExtListBox
        Private Function GetPixelsPerDialogUnits() As SizeF
            'Create measuring item (ignore Resharper suggestion to replace disposed object)
            Using PixelDrawer As Graphics = elbExtListBox.CreateGraphics

                'Handle graphics results in units of pixels
                PixelDrawer.PageUnit = GraphicsUnit.Pixel

                'Get dimensions
                Const MeasuredCharCount As Single = 224
                Dim Size As SizeF = PixelDrawer.MeasureString(" ", elbExtListBox.Font)
                Dim x As Integer, TotalCharWidth As Single, CharHeight As Single
                TotalCharWidth = Size.Width
                CharHeight = Size.Height

                For x = 33 To 255
                    TotalCharWidth += PixelDrawer.MeasureString(Chr(x), elbExtListBox.Font).Width
                Next

                ' The 224 characters measured are the space plus codes 33 to 255. Dialog units are a
                ' quarter of the average character width across and an eighth of the character
                ' height down. Example: a total width of 1568 px gives an average of 7 px, so one
                ' horizontal dialog unit is 1.75 px.
                Dim AveCharWidth As Single = TotalCharWidth / MeasuredCharCount
                Dim xDialogUnit As Single = AveCharWidth / 4
                Dim yDialogUnit As Single = CharHeight / 8

                'Return value
                Return New SizeF(xDialogUnit, yDialogUnit)

            End Using
        End Function
        Public Sub New(ByVal ExtListBox As ExtListBox)
            MyBase.New(ExtListBox)
            Me.elbExtListBox = ExtListBox
        End Sub

        'Overloaded add range methods
        Public Overloads Sub AddRange(ByVal ItemCollection As ExtListBox.IntegerCollection)
            'Add integers to extlistbox (for extlistbox int. collections)
            MyBase.AddRange(ItemCollection)
        End Sub
        Public Overloads Sub AddRange(ByVal ItemCollection As ListBox.IntegerCollection)
            'Add integers to extlistbox (for listbox int. collections)
            Dim DialogUnitWidth As Single = GetPixelsPerDialogUnits().Width

            For Each TabOffset As Integer In ItemCollection
                'Add each new tab offset to the list
                Add(CInt(Math.Ceiling(TabOffset * DialogUnitWidth)))
            Next
        End Sub
        Public Overloads Sub AddRange(ByVal TabOffsets() As Integer)
            ' These values are added unchanged, so they must already be in pixels.
            MyBase.AddRange(TabOffsets) 'Presumably these are already in pixel units...
        End Sub
        Public Overloads Sub AlignTabs(Optional ByVal SpacingBetweenColumns As Integer = 1, Optional ByVal ExpandOnly As Boolean = False)
            'Creates graphics device to measure each item's pixel width (ignore Resharper suggestion to replace disposed object)
            Using Measure As Graphics = elbExtListBox.CreateGraphics

                'Check for valid input value
                If SpacingBetweenColumns < 0 Then _
                    Throw New ArgumentException("Invalid spacing value!")

                'Get the current number of tabs if adjusting for a change 
                'or set the number of tabs to 1 and the array size to 1 if determining tab widths "from scratch"
                Dim TabCount As Integer
                Dim TabOffsets() As Integer
                ' Stored offsets are running totals, so they are turned back into per-column
                ' widths here. This lets each column only grow to fit. Example: stored 32, 51
                ' become widths 32, 19.
                If ExpandOnly Then
                    TabCount = Count
                    ReDim TabOffsets(TabCount - 1)

                    'Get the current tab-offset differences
                    Dim LastOffset As Integer = 0
                    For i As Integer = 0 To TabCount - 1
                        TabOffsets(i) = Me.Item(i) - LastOffset
                        LastOffset = Me.Item(i)
                    Next

                Else
                    ' Starting from scratch begins with one zero-width column. Every column then
                    ' gets its width only from the items measured below.
                    TabCount = 1
                    ReDim TabOffsets(0)

                End If

                'Handle graphics results in units of pixels
                Measure.PageUnit = GraphicsUnit.Pixel

                'Adjust tab offsets among the listbox entries
                With elbExtListBox
                    For ItemNum As Integer = 0 To .Items.Count - 1
                        'Consider the font of the given item
                        Dim ItemFont As Font = .Items.ItemInfo(ItemNum).Font
                        Dim EntryString As String = .Items.ItemInfo(ItemNum).DisplayString

                        'Get each line of the listbox entry and handle each tab on each line
                        For Each EntryLine As String In Regex.Split(EntryString, "\r\n|\r|\n")
                            'Handle each tab on the line
                            Dim TabsOnLine() As String = Regex.Split(EntryLine, "\t")
                            ' A line with no tab still counts as one column, and the column count
                            ' only ever grows to match the line with the most fields.
                            Dim TabsOnLineCount As Integer = TabsOnLine.Count
                            If TabsOnLineCount > TabCount Then
                                'If the number of tabs increases, 
                                'expand the tab-offset array to house more tabs
                                TabCount = TabsOnLineCount
                                ReDim Preserve TabOffsets(TabCount - 1)
                            End If

                            'Handle each tab on the line
                            For TabNum As Integer = 0 To TabsOnLineCount - 1
                                'Get the width 
                                Dim PixelLength As Integer = _
                                    CInt(Math.Ceiling((Measure.MeasureString(TabsOnLine(TabNum), ItemFont).Width)) + SpacingBetweenColumns)

                                'Make sure the tab-offset for this tab is at least as wide as the tab
                                TabOffsets(TabNum) = Math.Max(TabOffsets(TabNum), PixelLength)
                            Next
                        Next
                    Next

                    'Align tabs throughout all lines on all list items
                    Dim LineLength As Integer = 0
                    Clear()
                    For i As Integer = 0 To TabCount - 1
                        ' Widths are added up into running offsets. Example: widths 32 and 19
                        ' become offsets 32 and 51, one offset per column including the last.
                        LineLength += TabOffsets(i)
                        Add(LineLength)
                    Next
                    ' Custom offsets are switched on, and the extent goes back to -1 so the scroll
                    ' width is measured again with the new columns.
                    .UseCustomTabOffsets = True
                    .HorizontalExtent = ExtListBox.DefaultHorizontalExtent 'Clear any preset horizontal extent since scroll bar will be displayed

                    'If handle exists, refresh list-box to make sure new alignment is displayed
                    If .IsHandleCreated Then .Refresh()

                End With

            End Using
        End Sub
        Public Shadows Function ToArray() As Integer()
            'Return an array of integers
            Dim Array(Count - 1) As Integer
            For i As Integer = 0 To Count - 1
                Array(i) = Me.Item(i)
            Next
            Return Array
        End Function

    End Class
    <Description("Offsets for tabs relative to beginning of list-item text."), Category("Appearance"), Browsable(False)> _
    Public Shadows ReadOnly Property CustomTabOffsets() As IntegerCollection
        Get
            Return elbIntegerCollection
        End Get
    End Property
    Private ReadOnly elbIntegerCollection As IntegerCollection
#End Region
#Region "Horizontal extent and spacing between columns"
    Private elbHorizontalExtent As Integer = ExtListBox.DefaultHorizontalExtent
    Private elbSpacingBetweenColumns As Integer = ExtListBox.DefaultSpacingBetweenColumnsValue
    <Description("Indicates whether an list box will display a horizontal " & _
        "scroll bar for items beyond the right edge of the list box."), Category("Behavior")> _
    Public Shadows Property HorizontalScrollbar() As Boolean
        Get
            Return MyBase.HorizontalScrollbar
        End Get
        Set(ByVal value As Boolean)
            MyBase.HorizontalScrollbar = value
            ' The stored extent is applied again so the base control gets a measured width once
            ' the scroll bar appears.
            If value Then HorizontalExtent = elbHorizontalExtent
        End Set
    End Property
    <CategoryAttribute("Behavior"), Browsable(True), _
        Description("The width, in pixels, by which the list box can be scrolled horizontally. " & _
        "Only valid if HorizontalScrollbar Is True.")> _
    Public Shadows Property HorizontalExtent() As Integer
        Get
            'Return the extent
            Return elbHorizontalExtent
        End Get
        Set(ByVal value As Integer)
            'Limit the extent to valid values
            If value < DefaultHorizontalExtent Then
                elbHorizontalExtent = DefaultHorizontalExtent
            Else
                'Save any valid horizontal extent value
                elbHorizontalExtent = value
            End If

            'Extend width of list for any wider items if horizontal scrollbar is in place and handle created
            If HorizontalScrollbar AndAlso IsHandleCreated Then
                'Get the width of the widest item
                Dim Width As Integer = 0
                With Items

                    ' This tests the incoming value, not the stored one, so a value of -1 or below
                    ' always leads to measuring every entry through MeasureEntry.
                    If value > DefaultHorizontalExtent Then
                        'Use the value if it is set
                        Width = value
                    Else
                        'Otherwise calculate the width from the list
                        For i As Integer = 0 To Items.Count - 1
                            'Consider width of image and text
                            Dim e As New MeasureItemEventArgs(CreateGraphics, i)
                            MeasureEntry(e)
                            If e.ItemWidth > Width Then Width = e.ItemWidth
                            e.Graphics.Dispose()
                        Next
                    End If

                End With

                'Determine the width
                MyBase.HorizontalExtent = Width

                'Force the listbox to refresh itself
                Refresh()

            End If
        End Set
    End Property
    <CategoryAttribute("Behavior"), Browsable(True), _
        Description("The minimum with, in pixels, between columns for each item.")> _
    Public Property SpacingBetweenColumns() As Integer
        Get
            Return elbSpacingBetweenColumns
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                ' Any negative spacing is stored as -1, which turns off automatic tab alignment.
                ' Tab offsets that already exist are not changed.
                elbSpacingBetweenColumns = -1
            Else
                elbSpacingBetweenColumns = value
                ' A non-negative spacing realigns all columns at once from scratch, not expanding
                ' the current widths.
                CustomTabOffsets.AlignTabs(value)
            End If
        End Set
    End Property
    Private Const DefaultHorizontalExtent As Integer = -1
    Private Const DefaultSpacingBetweenColumnsValue As Integer = 1
#End Region

#Region "Set drawing mode (giving precedence to owner-draw fixed in advanced code and design!!!)"
    <Description("Whether to use fixed Or variable item height."), Category("Behavior")> _
    Public Shadows Property DrawMode() As DrawMode
        Get
            Return CType(MyBase.DrawMode, DrawMode)
        End Get
        Set(ByVal value As DrawMode)
            Select Case value
                ' Only the two height modes are accepted, since the control always draws its items
                ' itself. The cast relies on this DrawMode's values matching
                ' Windows.Forms.DrawMode numerically.
                Case DrawMode.UseFixedHeight, DrawMode.UseVariableHeight
                    MyBase.DrawMode = CType(value, Windows.Forms.DrawMode)
                Case Else
                    Throw New ArgumentOutOfRangeException("Invalid drawing mode!")
            End Select
        End Set
    End Property
#End Region
#Region "Text, images, or both"
    <Description("Display text, images, Or both in list."), Category("Behavior")> _
        Public Property DisplayMode() As DisplayMode
        Get
            Return elbDisplayMode
        End Get
        Set(ByVal value As DisplayMode)
            'Restrict display mode to valid constants
            elbDisplayMode = value And Global.ExtListAndCombo.DisplayMode.ShowImageAndText
        End Set
    End Property
    Private elbDisplayMode As DisplayMode
#End Region
#Region "Default image and image size"
    <Description("The height, in pixels, of items in the list box."), Category("Behavior")> _
    Public Shadows Property ItemHeight() As Integer
        Get
            Return MyBase.ItemHeight
        End Get
        Set(ByVal value As Integer)
            'Verify that input is within valid range
            If value < 0 OrElse value > MaxItemHeight Then _
                Throw New ArgumentOutOfRangeException("ItemHeight must be from 0 to " & MaxItemHeight.ToString & "!")

            MyBase.ItemHeight = value

            'Check to see if new item height was set (keeping the image info updated)
            CheckForNewItemHeight()
        End Set
    End Property
    <Description("Padding for images in list of items."), Category("Appearance")> _
    Public Property ImagePadding() As Padding
        Get
            Return elbImagePadding
        End Get
        Set(ByVal value As Padding)
            elbImagePadding = value
        End Set
    End Property
    Private elbImagePadding As System.Windows.Forms.Padding
    <Description("Dimensions of images in list of items."), Category("Appearance")> _
    Public Property ImageSize() As Size
        Get
            'Return image dimensions
            Return elbImageSize
        End Get
        Set(ByVal value As Size)
            'Do not allow negative size dimensions
            If value.Width < 0 OrElse value.Height < 0 _
                Then Throw New ArgumentException("Invalid image size!")

            'Set new image size
            elbImageSize = value
        End Set
    End Property
    <Description("Image to display for list items for which no image is specified."), Category("Appearance")> _
    Public Property DefaultImage() As Image
        Get
            Return elbDefaultImage
        End Get
        Set(ByVal value As Image)
            elbDefaultImage = GetCopyOfImage(value)
        End Set
    End Property
    Private elbDefaultImage As Image
    Private elbItemHeight As Integer
    Private elbImageSize As Size
#End Region
#Region "Events"
    Protected Overridable Sub OnCaretIndexChanged(ByVal e As System.EventArgs)
        RaiseEvent CaretIndexChanged(Me, e)
    End Sub
    Public Event CaretIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region
#Region "Other events"
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        'Call base handler
        MyBase.OnHandleCreated(e)

        'Reset horizontal extent if handle exists
        If IsHandleCreated Then HorizontalExtent = elbHorizontalExtent
    End Sub

    Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
        'Just call private default method for default handler
        MeasureEntry(e)

        'Return if there are no list items or the index is not in the (or a) collection range
        With Items
            ' MeasureEntry checks the index itself. The base handler, and so MeasureItem
            ' subscribers, only sees valid indexes.
            If e.Index < 0 OrElse e.Index >= .Count Then Exit Sub

            MyBase.OnMeasureItem(e)
        End With
    End Sub
    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        'Handle graphics results in units of pixels
        e.Graphics.PageUnit = GraphicsUnit.Pixel

        'Return if there are no list items or the index is not in the (or a) collection range
        With Items
            ' Exit Sub also skips MyBase.OnDrawItem, so DrawItem handlers never receive an index
            ' outside the list. For valid items they run after this drawing and can paint over it.
            If e.Index < 0 OrElse e.Index >= .Count Then Exit Sub

            '### Initialize listbox and working graphical information and resources
            'Set the basic multiline text output format
            Dim formatter As New StringFormat(StringFormatFlags.NoWrap)

            'We need to set the display text for the items if this is not a formatted listbox
            If Not FormattingEnabled Then .ItemInfo(e.Index).DisplayString = .ItemInfo(e.Index).ToString()

            '### Draw as much as possible of the text and images (with optional coloring and font style)
            DrawImageAndText( _
                e, .ItemInfo(e.Index), GetTextOffset, elbImageSize, elbImagePadding, _
                formatter, elbDisplayMode, elbHighlightTextBrush, elbHighlightBackgroundBrush, DesignMode)
            formatter.Dispose()
        End With

        'Call base handler
        MyBase.OnDrawItem(e)
    End Sub
    Protected Overrides Sub OnFormat(ByVal e As System.Windows.Forms.ListControlConvertEventArgs)

        'Flesh out the values -- calls for formatting adding or inserting item and making a new formatted string from a deprecated item in the collection
        Dim Info As ItemInfo = CType(e.ListItem, ItemInfo)

        'Create a new convert event arguments using the info's ToString representation in case there is no explicit format 
        Dim newE As New ListControlConvertEventArgs(Info.ToString, e.DesiredType, Info.Value)

        'Call OnFormat with the revised convert event arguments to set the complex item's format
        MyBase.OnFormat(newE)

        'Update the display string according to the change and return that display string as the listcontrolconverteventargs value 
        With Info
            ' The formatted text is cached in DisplayString; AlignTabs and GetItemText read it
            ' from there.
            .DisplayString = newE.Value.ToString
            e.Value = .DisplayString
        End With

    End Sub
    Protected Overrides Sub OnDisplayMemberChanged(ByVal e As EventArgs)
        ' While a data source or display member is being re-established, these four notifications
        ' are held back. This avoids firing events from an item list that is only partly rebuilt.
        If elbSettingSelectedValue OrElse elbSettingDisplayMember Then Exit Sub
        MyBase.OnDisplayMemberChanged(e)
    End Sub
    Protected Overrides Sub OnDataSourceChanged(ByVal e As EventArgs)
        If elbSettingSelectedValue OrElse elbSettingDisplayMember Then Exit Sub
        MyBase.OnDataSourceChanged(e)
    End Sub
    Protected Overrides Sub OnSelectedValueChanged(ByVal e As EventArgs)
        If elbSettingSelectedValue OrElse elbSettingDisplayMember Then Exit Sub
        MyBase.OnSelectedValueChanged(e)
    End Sub
    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        If elbSettingSelectedValue OrElse elbSettingDisplayMember Then Exit Sub

        'Notify of change to selection
        MyBase.OnSelectedIndexChanged(e)

        ' In single-select mode CaretIndexChanged is raised on every selection change, even if the
        ' index is the same. In multi-select mode it is raised only when the native caret actually
        ' moved.
        If SelectionMode = SelectionMode.One Then
            'If single item may be selected, caret index must be the selected index
            elbCaretIndex = SelectedIndex

            'Notify of change to the caret
            OnCaretIndexChanged(New EventArgs())

        Else
            'If multi-selection is enabled, get the current caret index
            Dim CurrentCaretIndex As Integer = GetCaretIndex()
            If CurrentCaretIndex <> elbCaretIndex Then
                'Record new caret index
                elbCaretIndex = CurrentCaretIndex

                'Notify of change to the caret
                OnCaretIndexChanged(New EventArgs())
            End If

        End If

    End Sub
    Private elbCaretIndex As Integer = -1
    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)

        'Check to see if new item height was set (keeping the image info updated)
        CheckForNewItemHeight()

    End Sub

#End Region
End Class
