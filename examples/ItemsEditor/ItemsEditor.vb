''' <summary>
''' Example host for the items editor: a PropertyGrid showing the ExtListBox or the ExtComboBox,
''' whichever was entered last. Its Items row opens frmListCollection through ExtListEditor, as a
''' designer would.
''' </summary>
Module ItemsEditor
    <STAThread()>
    Sub Main()
        Dim ListBox As New ExtListBox With {.Name = "ExtListBox1", .Location = New Point(12, 12), .Size = New Size(200, 150)}
        Dim ComboBox As New ExtComboBox With {.Name = "ExtComboBox1", .Location = New Point(12, 175), .Width = 200}
        Dim Grid As New PropertyGrid With {.Location = New Point(224, 12), .Size = New Size(300, 330), .SelectedObject = ListBox}
        Dim Form As New Form With {.Text = "Items editor example", .ClientSize = New Size(536, 354)}
        AddHandler ListBox.Enter, Sub() Grid.SelectedObject = ListBox
        AddHandler ComboBox.Enter, Sub() Grid.SelectedObject = ComboBox
        Form.Controls.AddRange(New Control() {ListBox, ComboBox, Grid})
        Application.Run(Form)
    End Sub
End Module
