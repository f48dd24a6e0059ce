''' <summary>
''' Checks that an ExtComboBox on a shown form reports its drop-down button's rectangle, size and
''' default bitmap consistently with one another. It also checks that a Simple-style combo, whose
''' list is always shown, exposes that list's handle, rectangle and size and maps points in it to
''' item indexes. With rows of height Row, y = Row + Row \ 2 lies in the second row (index 1). y = 3
''' * Row + Row \ 2 lies below the three items and gives -1.
''' </summary>
Public Class ComboBoxTests

    <Fact>
    Public Sub TheComboBoxKnowsItsButtonAndItsSimpleList()
        Dim ecb As New ExtComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Using ShowOnForm(ecb)
            Assert.True(ecb.IsHandleCreated)
            Assert.False(ecb.DropDownButtonRectangle().IsEmpty)
            Assert.Equal(ecb.DropDownButtonRectangle().Size, ecb.DropDownButtonSize())
            Dim Button As Bitmap = ecb.DefaultDropDownButton
            Assert.Equal(ecb.DropDownButtonSize(), Button.Size)
        End Using
        Dim Simple As New ExtComboBox With {.DropDownStyle = ComboBoxStyle.Simple, .Size = New Size(150, 120)}
        Using ShowOnForm(Simple)
            Simple.Items.AddRange(New Object() {"a", "b", "c"})
            Application.DoEvents()
            Assert.NotEqual(IntPtr.Zero, Simple.DropDownHandle)
            Assert.False(Simple.DropDownRectangle().IsEmpty)
            Assert.False(Simple.DropDownSize().IsEmpty)
            Dim Row As Integer = Simple.GetItemHeight(0)
            Assert.Equal(1, Simple.IndexFromDropDownPoint(5, Row + Row \ 2))
            Assert.Equal(-1, Simple.IndexFromDropDownPoint(5, Row * 3 + Row \ 2))
        End Using
    End Sub
End Class
