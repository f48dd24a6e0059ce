' Supplies the design-time modal editor for an ItemInfoCollection property. It fetches the
' designer's dialog service and refuses collections whose control has a data source. It then shows
' frmListCollection over the collection and returns the dialog's ItemInfoList only when the user
' confirms and the dialog reports a change. Every other path that does not throw hands back the
' value it was given.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Class ExtListEditor
	Inherits UITypeEditor

	Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As _
		UITypeEditorEditStyle

		Return UITypeEditorEditStyle.Modal

	End Function

	Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
		ByVal provider As System.IServiceProvider, ByVal value As Object) As Object

		Dim editorService As IWindowsFormsEditorService

		' If the host offers no editor service, this is Nothing, the dialog is skipped and the
		' incoming value is returned untouched.
		editorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

		If value Is Nothing Then _
			Throw New System.InvalidOperationException("An ItemInfoCollection instance must be specified!")

		If TypeOf value Is ItemInfoCollection Then
			Dim ItemInfoCollection As ItemInfoCollection

			ItemInfoCollection = CType(value, ItemInfoCollection)

			If Not editorService Is Nothing Then

				If Not ItemInfoCollection.ExtControl.DataSource Is Nothing Then
					Throw New System.InvalidOperationException("List cannot be modified manually when using a data source!")
				End If

				' Track changes
				ItemInfoCollection.IsChanged = False

				' Show dialog and check output
				Using EditorDialog As New frmListCollection(ItemInfoCollection)
					' Cancel, or OK with no change, falls through to return the original value.
					If editorService.ShowDialog(EditorDialog) = DialogResult.OK Then

						If EditorDialog.IsCollectionChanged Then
							Return EditorDialog.ItemInfoList
						End If

					End If
				End Using
			End If
		Else
			Throw New System.InvalidCastException("Initialization-list type must be ItemInfoCollection!")
		End If

		Return value
	End Function
End Class
