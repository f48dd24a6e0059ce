Imports System.ComponentModel

Public Class ListBoxTests

    ''' <summary>
    ''' A plain record whose Name and Id serve as DisplayMember and ValueMember.
    ''' </summary>
    Private Class Person
        Public Property Name As String
        Public Property Id As Integer
        Public Sub New(ByVal Name As String, ByVal Id As Integer)
            Me.Name = Name
            Me.Id = Id
        End Sub
    End Class

    ''' <summary>
    ''' ContainsListCollection is False, so GetList's result, the People list itself, is bound as
    ''' the items.
    ''' </summary>
    Private Class PeopleSource
        Implements IListSource
        Public ReadOnly People As New List(Of Person)
        Public ReadOnly Property ContainsListCollection As Boolean Implements IListSource.ContainsListCollection
            Get
                Return False
            End Get
        End Property
        Public Function GetList() As IList Implements IListSource.GetList
            Return People
        End Function
    End Class

    <Theory, InlineData(GetType(ExtListBox)), InlineData(GetType(ExtComboBox))>
    Public Sub ItemsCarryTheirOwnLookWithDefaultsFromTheControl(ByVal Kind As Type)
        ' The object is late-bound, so the same calls reach either control type's Items
        ' collection.
        Dim elb As Object = Activator.CreateInstance(Kind)
        elb.ForeColor = Color.Navy
        elb.BackColor = Color.Ivory
        Dim Red As Bitmap = Filled(Color.Red), Font As New Font(FontFamily.GenericSerif, 12)
        elb.DefaultImage = Filled(Color.Green)
        Using ShowOnForm(elb)
            With elb.Items
                ' Insert(0) pushes "a" to index 1. AddRange gives "b" and "c" the Red image and
                ' colour Green, but its font array has one entry, so only "b" (index 2) gets Font
                ' and "c" (index 3) falls back to the control's font.
                .Add("a", Nothing, Nothing, Color.Red, Color.Blue)
                .Insert(0, "first")
                .AddRange(New Object() {"b", "c"}, Red, New Font() {Font}, Color.Green, Nothing)
                .AddRange(New ItemInfo() {New ItemInfo("d")})
                Assert.Equal(New Object() {"first", "a", "b", "c", "d"}, Values(elb))
                ' Unset attributes come from the control, given ones stay.
                Assert.Equal(Color.Navy, .ItemInfo(0).Color)
                Assert.Equal(Color.Ivory, .ItemInfo(0).BackColor)
                Assert.Same(elb.Font, .ItemInfo(0).Font)
                Assert.Same(elb.DefaultImage, .ItemInfo(0).Image)
                Assert.Equal(Color.Red, .ItemInfo(1).Color)
                Assert.Equal(Color.Blue, .ItemInfo(1).BackColor)
                Assert.Same(Red, .ItemInfo(3).Image)
                Assert.Same(Font, .ItemInfo(2).Font)
                Assert.Same(elb.Font, .ItemInfo(3).Font)
                Assert.Equal(Color.Green, .ItemInfo(3).Color)
                Assert.Equal(Color.Ivory, .ItemInfo(3).BackColor)

                ' The order is first, a, b, c, d, so "b" is at 2. Removing "b" and then index 0
                ' ("first") leaves a, c, d.
                Assert.Equal(2, .IndexOf("b"))
                Assert.True(.Contains("c"))
                Assert.False(.Contains("z"))
                .Remove("b")
                .RemoveAt(0)
                Assert.Equal(New Object() {"a", "c", "d"}, Values(elb))

                ' Item(i) replaces the value only; ItemInfo(i) replaces the whole item.
                .Item(0) = "A"
                Assert.Equal("A", .Item(0))
                ' "a"'s Red colour survives the value replacement.
                Assert.Equal(Color.Red, .ItemInfo(0).Color)
                Assert.Equal("A", elb.GetItemText("A"))
                ' The new item sets only Color, so its back colour resolves to the control's
                ' Ivory.
                .ItemInfo(1) = New ItemInfo("C", Nothing, Nothing, Color.Pink)
                Assert.Equal(Color.Pink, .ItemInfo(1).Color)
                Assert.Equal(Color.Ivory, .ItemInfo(1).BackColor)

                ' The object overload copies values starting at slot 1, leaving slot 0 Nothing.
                ' The ItemInfo overload copies the item objects themselves.
                Dim Copied(3) As Object, Infos(2) As ItemInfo
                .CopyTo(Copied, 1)
                .CopyTo(Infos, 0)
                Assert.Equal(New Object() {Nothing, "A", "C", "d"}, Copied)
                Assert.Same(.ItemInfo(2), Infos(2))
            End With
        End Using
    End Sub

    <Fact>
    Public Sub ItemsAreDrawnAndMeasuredWithTheirImagesAndColours()
        ' No border, 20-pixel rows, a 10x10 image and 2 pixels of padding: the image spans x 2 to
        ' 11 and is centred vertically, y 5 to 14 ((20 - 10) / 2 = 5). So (6, 9) is red, and x 190
        ' lies past the text on the row's back colour.
        Dim elb As New ExtListBox With {.BorderStyle = BorderStyle.None, .Size = New Size(200, 100), _
            .DrawMode = DrawMode.UseFixedHeight, .ItemHeight = 20, .ImageSize = New Size(10, 10), _
            .ImagePadding = New Padding(2), .HighlightBackColor = Color.Blue, .HighlightTextColor = Color.White}
        Using ShowOnForm(elb)
            elb.Items.Add("x", Filled(Color.Red, 10), Nothing, Color.Black, Color.Yellow)
            elb.Items.Add("y", Nothing, Nothing, Color.Black, Color.Lime)
            elb.SelectedIndex = 1
            Using Shot As Bitmap = Render(elb)
                ' Image inside its padding, centred in the 20 pixel row; back colours; highlight.
                Assert.Equal(Color.Red.ToArgb, Shot.GetPixel(6, 9).ToArgb)
                Assert.Equal(Color.Yellow.ToArgb, Shot.GetPixel(190, 10).ToArgb)
                ' Row 1 is selected, so y 30 shows the Blue highlight instead of Lime.
                Assert.Equal(Color.Blue.ToArgb, Shot.GetPixel(190, 30).ToArgb)
            End Using
            elb.DisplayMode = DisplayMode.ShowText
            Using Shot As Bitmap = Render(elb)
                ' Text-only mode draws no image, so the same pixel shows row 0's Yellow.
                Assert.Equal(Color.Yellow.ToArgb, Shot.GetPixel(6, 9).ToArgb)
            End Using
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() elb.ItemHeight = 256)
            Assert.Throws(Of ArgumentException)(Sub() elb.ImageSize = New Size(-1, 1))

            ' Variable height: a three-line item is measured taller than a one-line item.
            elb.DrawMode = DrawMode.UseVariableHeight
            elb.Items.Add("one" & vbCrLf & "two" & vbCrLf & "three")
            ' The three-line item is at least twice as tall as the one-line item 1.
            Assert.True(elb.GetItemHeight(2) > 2 * elb.GetItemHeight(1))
        End Using
    End Sub
    <Fact>
    Public Sub ColumnsAreAlignedAndTheListScrollsToItsWidestItem()
        Dim elb As New ExtListBox With {.UseCustomTabOffsets = True, .HorizontalScrollbar = True, .Size = New Size(120, 80)}
        Using ShowOnForm(elb)
            elb.Items.Add("a" & vbTab & "bb" & vbTab & "ccc")
            elb.Items.Add("a much longer first column" & vbTab & "x")
            elb.SpacingBetweenColumns = 15
            ' The first item has three columns, giving three offsets. The first offset is the
            ' widest first column plus the spacing: a 150-pixel column with spacing 15 gives 165.
            Dim Offsets() As Integer = elb.CustomTabOffsets.ToArray()
            Dim Widest As Integer
            Using g As Graphics = elb.CreateGraphics()
                Widest = CInt(Math.Ceiling(g.MeasureString("a much longer first column", elb.Font).Width))
            End Using
            Assert.Equal(3, Offsets.Length)
            Assert.Equal(Widest + 15, Offsets(0))
            Assert.True(Offsets(1) > Offsets(0) AndAlso Offsets(2) > Offsets(1))

            ' Measured from the widest item, or as set.
            Dim Measured As Integer = DirectCast(elb, ListBox).HorizontalExtent
            Assert.True(Measured >= Offsets(1))
            ' A set extent overrides the measured one. A negative value is stored as -1, and the
            ' base extent goes back to the measured width.
            elb.HorizontalExtent = 500
            Assert.Equal(500, DirectCast(elb, ListBox).HorizontalExtent)
            elb.HorizontalExtent = -5
            Assert.Equal(-1, elb.HorizontalExtent)
            Assert.Equal(Measured, DirectCast(elb, ListBox).HorizontalExtent)

            ' Pixels are taken as they are, dialog units are scaled.
            elb.SpacingBetweenColumns = -1
            elb.CustomTabOffsets.Clear()
            elb.CustomTabOffsets.AddRange(New Integer() {50, 120})
            Assert.Equal(New Integer() {50, 120}, elb.CustomTabOffsets.ToArray())
            ' A ListBox.IntegerCollection is taken as dialog units, so 40 is scaled. Except then
            ' leaves just that scaled value.
            Dim DialogUnits As New ListBox.IntegerCollection(New ListBox())
            DialogUnits.Add(40)
            elb.CustomTabOffsets.AddRange(DialogUnits)
            Dim Scaled As Integer = elb.CustomTabOffsets.ToArray().Except({50, 120}).Single()
            Assert.InRange(Scaled, 41, 160)
            ' Adding items keeps hand-set offsets when automatic alignment is off.
            elb.Items.Add("q" & vbTab & "r")
            ' Still three offsets: the new item added none.
            Assert.Equal(3, elb.CustomTabOffsets.Count)
        End Using
    End Sub

    <Theory, InlineData(GetType(ExtListBox)), InlineData(GetType(ExtComboBox))>
    Public Sub DataBindingWithMembersSelectedValueAndSorting(ByVal Kind As Type)
        Dim elb As Object = Activator.CreateInstance(Kind)
        Dim People As New List(Of Person) From {New Person("Carol", 3), New Person("Alice", 1), New Person("Bob", 2)}
        Using ShowOnForm(elb)
            elb.DisplayMember = "Name"
            elb.ValueMember = "Id"
            ' The colour array applies by item index: Carol Red, Alice Green, and Bob, past the
            ' array's end, the control's ForeColor.
            elb.SetDataSource(People, Nothing, Nothing, New Color() {Color.Red, Color.Green}, Color.White)
            Assert.Same(People, elb.DataSource)
            Assert.Equal(3, elb.Items.Count)
            Assert.Equal("Carol", elb.GetItemText(People(0)))
            Assert.Equal(Color.Green, elb.Items.ItemInfo(1).Color)
            Assert.Equal(elb.ForeColor, elb.Items.ItemInfo(2).Color)

            ' Id 2 is Bob, People(2).
            elb.SelectedValue = 2
            Assert.Same(People(2), elb.SelectedItem)
            Assert.Equal(2, elb.SelectedValue)

            ' Sorting orders the shown items by name but leaves DataSource as the same list
            ' instance.
            elb.Sorted = True
            Assert.Equal(New String() {"Alice", "Bob", "Carol"}, Values(elb).Select(Function(p) DirectCast(p, Person).Name))
            Assert.Same(People, elb.DataSource)

            Dim Source As New PeopleSource
            Source.People.Add(New Person("Dan", 4))
            elb.DataSource = Source
            Assert.Equal("Dan", elb.GetItemText(Source.People(0)))
            ' 5 is neither an IList nor an IListSource, so it is refused.
            Assert.Throws(Of ArgumentException)(Sub() elb.DataSource = 5)

            ' A member set after the source, and changed later, gives the drawn items' text, with
            ' formatting off (ExtListBox) or on (ExtComboBox, as the designer sets it).
            elb.DataSource = Nothing
            elb.FormattingEnabled = Kind Is GetType(ExtComboBox)
            elb.DataSource = People
            ' Each step is drawn, so the text checked is what the drawing used.
            Render(elb)
            elb.DisplayMember = "Name"
            Render(elb)
            Assert.Equal("Carol", elb.GetItemText(People(0)))
            elb.DisplayMember = "Id"
            Render(elb)
            Assert.Equal("3", elb.GetItemText(People(0)))

            elb.DataSource = Nothing
            ' Clearing the source also resets DisplayMember to "".
            Assert.Null(elb.DataSource)
            Assert.Equal("", elb.DisplayMember)
            elb.Items.Add("b")
            elb.Items.Add("a")
            ' Sorted is still on, so "b" then "a" comes out a, b.
            Assert.Equal(New Object() {"a", "b"}, Values(elb))
            ' Without the member on the item, the item itself is the value, found with or without
            ' a selection; no match clears.
            Assert.Equal(-1, elb.SelectedIndex)
            elb.SelectedValue = "a"
            Assert.Equal(0, elb.SelectedIndex)
            elb.SelectedValue = "b"
            Assert.Equal(1, elb.SelectedIndex)
            elb.SelectedValue = "zz"
            Assert.Equal(-1, elb.SelectedIndex)

            ' A sorted list sorts again by a member changed once the items exist; the combo's
            ' selection follows its item.
            elb.Items.Clear()
            elb.DisplayMember = "Name"
            elb.Items.AddRange(New Object() {New Person("Zoe", 1), New Person("Max", 3), New Person("Sue", 2)})
            ' Sorted by Name the order is Max, Sue, Zoe, so index 0 selects Max. Re-sorting by Id
            ' gives Zoe 1, Sue 2, Max 3, and the combo's selection moves with Max to index 2.
            elb.SelectedIndex = 0
            elb.DisplayMember = "Id"
            Assert.Equal(New String() {"Zoe", "Sue", "Max"}, Values(elb).Select(Function(p) DirectCast(p, Person).Name))
            If Kind Is GetType(ExtComboBox) Then Assert.Equal("Max", elb.SelectedItem.Name)
        End Using
    End Sub

    <Theory, InlineData(GetType(ExtListBox)), InlineData(GetType(ExtComboBox))>
    Public Sub SearchFindsPrefixesExactTextAndInsertionPoints(ByVal Kind As Type)
        Dim elb As Object = Activator.CreateInstance(Kind)
        Using ShowOnForm(elb)
            elb.Items.AddRange(New Object() {"apple", "Banana", "cherry", "cherry pie"})
            ' Prefix search returns the first match. Given a start index it searches after that
            ' index, wrapping round: from 2 it finds 3, from 3 it wraps back to 2.
            Assert.Equal(2, elb.FindString("ch"))
            Assert.Equal(3, elb.FindString("ch", 2))
            Assert.Equal(2, elb.FindString("ch", 3))
            ' Exact matching ignores case but needs the whole text.
            Assert.Equal(2, elb.FindStringExact("CHERRY"))
            Assert.Equal(-1, elb.FindStringExact("cher"))
            Assert.Equal("Banana", elb.GetItemText("Banana"))

            Assert.Equal(2, elb.FindStringBinarySearch("cherry"))
            ' With False a prefix is enough, and case is again ignored.
            Assert.Equal(2, elb.FindStringBinarySearch("cHe", False))
            ' Not found: the complement of where it belongs.
            Assert.Equal(Not 2, elb.FindStringBinarySearch("blueberry"))
            ' "aardvark" sorts before everything (Not 0) and "date" after all four (Not 4).
            ' "cherry p" sorts between "cherry" and "cherry pie" (Not 3).
            Assert.Equal(Not 0, elb.FindStringBinarySearch("aardvark"))
            Assert.Equal(Not 4, elb.FindStringBinarySearch("date"))
            Assert.Equal(Not 3, elb.FindStringBinarySearch("cherry p"))
            elb.Items.Clear()
            ' An empty list gives -1, which equals Not 0, the insertion point 0.
            Assert.Equal(-1, elb.FindStringBinarySearch("x"))
        End Using
    End Sub

    <Fact>
    Public Sub InitialListItemsFillTheListAndAreRefusedOnceItIsFilled()
        Dim Other As New ExtListBox With {.ForeColor = Color.Red}
        ' The designed items belong to Other, whose colour is Red. Item "x" sets no colour, so it
        ' resolves to Red even in the copy.
        Dim Designed As New ItemInfoCollection(Other, New ItemInfo() {New ItemInfo("x"), New ItemInfo("y", Nothing, Nothing, Color.Blue)})
        Dim elb As New ExtListBox With {.ForeColor = Color.Green}
        Using ShowOnForm(elb)
            elb.InitialListItems = Designed
            Assert.Equal(New Object() {"x", "y"}, elb.Items.ToArray().Select(Function(i) i.Value))
            ' The list holds its own copies: the designed items keep their control.
            Assert.NotSame(Designed(0), elb.Items.ItemInfo(0))
            Assert.Equal(Color.Red, elb.Items.ItemInfo(0).Color)
            Assert.Equal(Color.Blue, elb.Items.ItemInfo(1).Color)

            ' Once the list is filled, assigning again throws. After Clear, Nothing is accepted
            ' and reads back as an empty collection, not Nothing.
            Assert.Throws(Of MemberAccessException)(Sub() elb.InitialListItems = Designed)
            elb.Items.Clear()
            elb.InitialListItems = Nothing
            Assert.Equal(0, elb.Items.Count)
            Assert.Equal(0, elb.InitialListItems.Count)
        End Using
    End Sub
    <Fact>
    Public Sub SelectionCollectionsAndTheCaretOfAMultiSelectList()
        Dim elb As New ExtListBox With {.SelectionMode = SelectionMode.MultiExtended}
        Dim Changes As Integer = 0
        AddHandler elb.CaretIndexChanged, Sub() Changes += 1
        Using ShowOnForm(elb)
            elb.Items.AddRange(New Object() {"a", "b", "c", "d"})
            ' Selection is added both by index and by item. ObjectCollectionIndexOf maps selection
            ' position 1 to item index 3. SelectedItem is the first selected item, "b", while the
            ' caret sits on the last one added, 3.
            elb.SelectedIndices.Add(1)
            elb.SelectedItems.Add("d")
            Assert.Equal(New Integer() {1, 3}, elb.SelectedIndices.ToArray())
            Assert.Equal("d", elb.SelectedItems.Item(1))
            Assert.Equal(1, elb.SelectedItems.IndexOf("d"))
            Assert.Equal(3, elb.SelectedIndices.ObjectCollectionIndexOf(1))
            Assert.Same(elb.Items.ItemInfo(3), elb.SelectedItems.ToArray()(1))
            Assert.Equal("b", elb.SelectedItem)
            Assert.Same(elb.Items.ItemInfo(1), elb.SelectedItemInfo)
            Assert.Equal(3, elb.CaretIndex)
            Assert.True(Changes > 0)

            Dim Before As Integer = Changes
            ' Setting the caret raises CaretIndexChanged exactly once and leaves the selection
            ' alone. With four items, 4 is out of range.
            elb.CaretIndex = 2
            Assert.Equal(2, elb.CaretIndex)
            Assert.Equal(Before + 1, Changes)
            Assert.Equal(New Integer() {1, 3}, elb.SelectedIndices.ToArray())
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() elb.CaretIndex = 4)

            elb.SelectedItems.Remove("b")
            elb.SelectedItemInfo = elb.Items.ItemInfo(0)
            Assert.True(elb.SelectedIndices.Contains(0))
            ' Assigning Nothing leaves the selection as it is. Only Clear empties it, for items
            ' and indices alike.
            elb.SelectedItemInfo = Nothing
            Assert.True(elb.SelectedIndices.Contains(0))
            elb.SelectedIndices.Clear()
            Assert.Equal(0, elb.SelectedItems.Count)
        End Using
    End Sub
End Class
