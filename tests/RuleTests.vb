''' <summary>
''' Checks, as xUnit facts, four rules of the item-list code. An ItemInfo fills its unset attributes
''' from the control it joins, and it is copied when added to a second control.
''' GetNormalizedItemInfoList fits per-item arrays to the value count and refuses other argument
''' kinds. The remaining facts cover the checks VerifyControlType makes for its flags and how
''' CustomTypeUndoStack trims its history. Each fact builds its own controls, so no state passes
''' between them.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub ItemInfoTakesUnsetAttributesFromItsControlAndIsCopiedForASecondControl()
        Dim First As New ExtListBox With {.ForeColor = Color.Red, .BackColor = Color.Yellow}
        Dim Second As New ExtListBox With {.ForeColor = Color.Blue}
        ' Only the fourth argument, the color, is set, so the first asserts see the unattached
        ' defaults.
        Dim Info As New ItemInfo(Nothing, Nothing, Nothing, Color.Green)
        Assert.Equal("", Info.Value)
        Assert.Null(Info.Font)
        Assert.Equal(Color.Empty, Info.BackColor)

        First.Items.Add(Info)
        Assert.Same(Info, First.Items.ItemInfo(0))
        Assert.Equal(Color.Green, Info.Color)
        Assert.Equal(Color.Yellow, Info.BackColor)
        Assert.Same(First.Font, Info.Font)
        ' Attached, Nothing and Color.Empty mean the control's value again.
        Info.Color = Color.Empty
        Assert.Equal(Color.Red, Info.Color)

        ' Info already belongs to First, so Second gets a separate copy that shares the Font
        ' reference and keeps the inherited BackColor. Editing the copy therefore leaves First's
        ' value unchanged.
        Second.Items.Add(Info)
        Dim Copy As ItemInfo = Second.Items.ItemInfo(0)
        Assert.NotSame(Info, Copy)
        Assert.Same(Info.Font, Copy.Font)
        Assert.Equal(Color.Yellow, Copy.BackColor)
        Copy.Value = "changed"
        Assert.Equal("", First.Items.Item(0))
    End Sub

    <Fact>
    Public Sub NormalizedItemInfoListPadsTruncatesAndRefusesOtherTypes()
        Dim elb As New ExtListBox With {.ForeColor = Color.Navy}
        Dim Image As Bitmap = Filled(Color.Red)
        ' The single image goes to all three items. The one-element color array covers only item
        ' 0, so item 2 falls back to Navy. The four back colors are cut to three, so item 2 gets
        ' Gray.
        Dim List() As ItemInfo = GetNormalizedItemInfoList(elb, New Object() {"a", "b", "c"}, Image, Nothing, _
            New Color() {Color.Red}, New Color() {Color.White, Color.Black, Color.Gray, Color.Pink})
        Assert.Equal(3, List.Length)
        Assert.All(List, Sub(i) Assert.Same(Image, i.Image))
        Assert.Equal(Color.Red, List(0).Color)
        Assert.Equal(Color.Navy, List(2).Color)
        Assert.Equal(Color.Gray, List(2).BackColor)
        Assert.All(List, Sub(i) Assert.Same(elb, i.ExtControl))
        Assert.Empty(GetNormalizedItemInfoList(elb, New Object() {}, Nothing, Nothing, Nothing, Nothing))
        ' Each of these four calls must raise ArgumentException, including the empty Font array in
        ' the font slot.
        Assert.Throws(Of ArgumentException)(Function() GetNormalizedItemInfoList(elb, {"a"}, "image", Nothing, Nothing, Nothing))
        Assert.Throws(Of ArgumentException)(Function() GetNormalizedItemInfoList(elb, {"a"}, Nothing, Color.Red, Nothing, Nothing))
        Assert.Throws(Of ArgumentException)(Function() GetNormalizedItemInfoList(elb, {"a"}, Nothing, Nothing, New Font() {}, Nothing))
        Assert.Throws(Of ArgumentException)(Function() GetNormalizedItemInfoList(elb, {"a"}, Nothing, Nothing, Nothing, 1))
    End Sub

    <Fact>
    Public Sub VerifyControlTypeChecksTheFlagsItIsGiven()
        ' A null control passes with the plain ExtListBox flag but is rejected under MustBeEither.
        VerifyControlType(Nothing, ControlVerificationFlags.ExtListBox)
        Assert.Throws(Of ArgumentNullException)(Sub() VerifyControlType(Nothing, ControlVerificationFlags.MustBeEither))
        VerifyControlType(New ExtListBox, ControlVerificationFlags.MustBeEither)
        VerifyControlType(New ExtListBox, ControlVerificationFlags.MustBeExtListBox)
        Assert.Throws(Of InvalidCastException)(Sub() VerifyControlType(New ExtListBox, ControlVerificationFlags.MustBeExtComboBox))
        ' A plain ListBox is refused with InvalidCastException, and the ItemInfoCollection
        ' constructor refuses it the same way.
        Assert.Throws(Of InvalidCastException)(Sub() VerifyControlType(New ListBox, ControlVerificationFlags.MustBeEither))
        Assert.Throws(Of InvalidCastException)(Function() New ItemInfoCollection(New ListBox))
    End Sub

    <Fact>
    Public Sub UndoStackDropsItsOldestAtCapacityAndItsRedoAfterANewValue()
        ' With capacity 3, pushing B, C and D keeps only those three, so two undos reach B and
        ' stop there. InitialValue still reports A.
        Dim Stack As New CustomTypeUndoStack(Of String)("A", 3)
        Stack.SetNewValue("B")
        Stack.SetNewValue("C")
        Stack.SetNewValue("D")
        Assert.Equal("D", Stack.CurrentValue)
        Assert.Equal("A", Stack.InitialValue)
        Stack.Undo()
        Stack.Undo()
        Assert.Equal("B", Stack.CurrentValue)
        Assert.False(Stack.CanUndo())
        Assert.True(Stack.CanRedo())
        Stack.Redo()
        Assert.Equal("C", Stack.CurrentValue)
        Stack.Undo()
        ' Setting E after undoing to B discards the redo entry C, so a single undo returns to B.
        Stack.SetNewValue("E")
        Assert.Equal("E", Stack.CurrentValue)
        Assert.False(Stack.CanRedo())
        Stack.Undo()
        Assert.Equal("B", Stack.CurrentValue)
    End Sub
End Class
