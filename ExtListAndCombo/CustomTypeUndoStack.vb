''' <summary>
''' Keeps a bounded history of values with a cursor. SetNewValue discards any redo entries ahead of
''' the cursor and then appends. Undo and Redo only move the cursor, and CurrentValue reads the
''' entry the cursor points at.
''' </summary>
Class CustomTypeUndoStack(Of CustomType)
	Private Const DefaultMaxLength As Integer = 100
	Private Index As Integer = -1
	Private UndoStack As New List(Of CustomType)
	Private ctInitialValue As CustomType
	Private ctCurrentValue As CustomType
	Private ctMaxLength As Integer = DefaultMaxLength

	Public Sub New(ByVal InitialValue As CustomType, Optional ByVal MaxLength As Integer = DefaultMaxLength)
		UndoStack.Add(InitialValue)
		ctInitialValue = InitialValue
		ctCurrentValue = InitialValue
		Index = 0
		ctMaxLength = MaxLength
	End Sub

	Public ReadOnly Property CurrentValue() As CustomType
		Get
			Return UndoStack(Index)
		End Get
	End Property

	Public ReadOnly Property InitialValue() As CustomType
		Get
			Return ctInitialValue
		End Get
	End Property

	Public Sub SetNewValue(ByVal NewValue As CustomType)
		With UndoStack

			' At the cap, the oldest entry is dropped and Index stays put, so it lands on the
			' appended value. For example, MaxLength 3 holding A,B,C at Index 2 becomes B,C,D,
			' still at Index 2.
			If Index = ctMaxLength - 1 Then
				' Maximum length reached, begin shifting
				.RemoveAt(0)
			Else
				' Step forward in undo/redo stack, and erase all future list items
				Index += 1
				While .Count > Index
					.RemoveAt(Index)
				End While
			End If

			.Add(NewValue)

		End With
	End Sub

	Public Function CanUndo() As Boolean
		Return Index > 0
	End Function

	Public Sub Undo()
		If Index > 0 Then Index -= 1
	End Sub

	Public Function CanRedo() As Boolean
		Return Index < UndoStack.Count - 1
	End Function

	Public Sub Redo()
		If Index < UndoStack.Count - 1 Then Index += 1
	End Sub
End Class
