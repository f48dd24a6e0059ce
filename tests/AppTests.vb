Imports WindowsApp1

''' <summary>
''' frmTest, created and shown as the program does.
''' </summary>
Public Class AppTests

    ''' <summary>
    ''' The text of the tip a ToolTip shows now (Mono's tip window), Nothing while none is shown.
    ''' </summary>
    Private Function ShownTip(ByVal Tip As ToolTip) As String
        ' The tip window is a private field of the ToolTip, read by reflection. A tip counts as
        ' shown only while that window is visible, so text left over from a hidden tip gives
        ' Nothing.
        Dim Window As Control = CType(GetType(ToolTip).GetField("tooltip_window", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Tip), Control)
        Return If(Window.Visible, Window.Text, Nothing)
    End Function

    <Fact>
    Public Sub StartShowsTheColouredColumnListAndOneComboItemPerFontStyle()
        Using Form As New frmTest
            Form.Show()
            ' DoEvents lets the form's load work run before anything is inspected, as each test
            ' here does after Show.
            Application.DoEvents()
            With Form.elbExtListBox
                Assert.Equal(4, .Items.Count)
                Assert.Equal(Color.Blue, .Items.ItemInfo(0).Color)
                Assert.Equal(Color.Yellow, .Items.ItemInfo(0).BackColor)
                Assert.Equal(Color.Red, .Items.ItemInfo(3).BackColor)
                Assert.Equal(3, .CustomTabOffsets.Count)
                ' Item 2 is at least three rows tall, with 3 pixels of slack: a 13-pixel single
                ' row gives a threshold of 36.
                Assert.True(.GetItemHeight(2) >= 3 * .GetItemHeight(1) - 3)
                ' The cast reads the base ListBox's extent, which is wider than the client area,
                ' so the list scrolls sideways.
                Assert.True(DirectCast(Form.elbExtListBox, ListBox).HorizontalExtent > .ClientSize.Width)
            End With
            With Form.ecbExtComboBox
                Assert.Equal(16, .Items.Count)
                ' Styles 0 to 15 are every combination of the four FontStyle flags (Bold 1, Italic
                ' 2, Underline 4, Strikeout 8), so item i is drawn in style i.
                For Style As Integer = 0 To 15
                    Assert.Equal(CType(Style, FontStyle), .Items.ItemInfo(Style).Font.Style)
                    Assert.Equal(New Size(16, 16), .Items.ItemInfo(Style).Image.Size)
                Next
                ' The item text counts from one, so index 15 reads "Item # 16".
                Assert.Equal("Item # 16 in this particular font style", .Items.Item(15))
            End With
        End Using
    End Sub

    <Fact>
    Public Sub TheCustomDropDownButtonIsPutOnTheButtonAndPreviewed()
        Using Form As New frmTest
            Form.Show()
            Application.DoEvents()
            With Form.ecbExtComboBox
                Assert.Null(.CustomDropDownButton)
                ' The preview picture tracks the button size in all three states: default, custom,
                ' and default again.
                Assert.Equal(.DropDownButtonSize(), Form.pbxDropDownButton.Image.Size)
                Form.chkDropDownButton.Checked = True
                ' A custom button takes the image list's image size.
                Assert.Equal(Form.imglstExtComboBoxImages.ImageSize, .CustomDropDownButton.Size)
                Assert.False(.DropDownButtonSize().IsEmpty)
                Assert.Equal(.DropDownButtonSize(), Form.pbxDropDownButton.Image.Size)
                Form.chkDropDownButton.Checked = False
                Assert.Null(.CustomDropDownButton)
                Assert.Equal(.DropDownButtonSize(), Form.pbxDropDownButton.Image.Size)
            End With
        End Using
    End Sub

    <Fact>
    Public Sub TheComboBoxTipNamesTheSelectedItemAndHidesOnLeaving()
        Using Form As New frmTest
            Form.Show()
            Application.DoEvents()
            Form.ecbExtComboBox.SelectedIndex = 2
            ' Index 2 is the third item, whose text reads "Item # 3". Changing the selection shows
            ' the tip by itself.
            Assert.Equal("selected this item: ""Item # 3 in this particular font style""", ShownTip(Form.tltpExtComboBox))
            ' Empty text hides the tip. The next selection change shows it again.
            Form.ShowExtComboBoxTooltip(Form.ecbExtComboBox, Form.tltpExtComboBox, "")
            Assert.Null(ShownTip(Form.tltpExtComboBox))
            Form.ecbExtComboBox.SelectedIndex = -1
            Assert.Equal("selected no item", ShownTip(Form.tltpExtComboBox))
        End Using
    End Sub

    <Fact>
    Public Sub MovingOverTheOpenListShowsItsMouseStatus()
        Using Form As New frmTest
            Form.Show()
            Application.DoEvents()
            With Form.ecbExtComboBox
                .DroppedDown = True
                Application.DoEvents()
                ' The message packs its point with Y in the high word and X in the low word, so 2
                ' << 16 Or 5 is client point (5, 2). That point lies in the first row, as the
                ' label reports.
                SendAsMono(.DropDownHandle, &H200, IntPtr.Zero, New IntPtr(2 << 16 Or 5))
                Assert.Contains("client coordinates: 5, 2", Form.lblDropDownListMouseStatus.Text)
                Assert.EndsWith("hovering over this item: ""Item # 1 in this particular font style""", Form.lblDropDownListMouseStatus.Text)
                ' The list is closed again before the form is disposed.
                .DroppedDown = False
            End With
        End Using
    End Sub

    <Fact>
    Public Sub TheListBoxTipShowsTheCaretIndex()
        Using Form As New frmTest
            Form.Show()
            Application.DoEvents()
            ' The caret follows the selection, and the tip is rebuilt from the caret index.
            Form.elbExtListBox.SelectedIndex = 2
            Assert.Equal("Caret index: 2", Form.tltpExtListBox.GetToolTip(Form.elbExtListBox))
        End Using
    End Sub
End Class
