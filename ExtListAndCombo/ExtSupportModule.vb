Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' Module containing common code for ExtListBox and ExtComboBox
''' </summary>
Module ExtSupportModule
	Friend Const MaxItemHeight As Integer = 255

	''' <summary>
	''' The image box is the item height less 1 pixel on each side, e.g. ItemHeight 18 gives 16x16.
	''' It is clamped at 0, never negative.
	''' </summary>
	Friend Sub SetImageInfo(ByVal ItemHeight As Integer, ByRef ImageSize As Size, ByRef ImagePadding As Padding)

		' Set image padding
		ImagePadding = New Padding(1, 1, 1, 1)

		' Calculate image size
		Dim Width As Integer = Math.Max(ItemHeight - ImagePadding.Left - ImagePadding.Right, 0)
		Dim Height As Integer = Math.Max(ItemHeight - ImagePadding.Top - ImagePadding.Bottom, 0)
		ImageSize = New Size(Width, Height)

	End Sub

	''' <summary>
	''' A non-empty ImageSize always wins. Otherwise the image is scaled to the padded item height,
	''' keeping its aspect ratio. ItemHeight -1 keeps the image's own height.
	''' </summary>
	Friend Function GetDesiredImageSize(ByVal Image As Image, ByVal ImageSize As Size, _
		ByVal ImagePadding As Padding, ByVal ItemHeight As Integer) As Size
		' Determine desired image size (considering padding, height restrictions, and aspect ratio)

		If Image Is Nothing OrElse ImageSize <> Size.Empty Then
			' ImageSize will set the maximum size of the image
			Return ImageSize
		End If

		' Set default size
		Dim ItemHeightSet As Boolean = (ItemHeight > -1)
		If ItemHeightSet Then
			ItemHeight -= ImagePadding.Top + ImagePadding.Bottom
			If ItemHeight < 0 Then ItemHeight = 0
		Else
			ItemHeight = Image.Height
		End If

		' Example: a 32x16 image with ItemHeight 20 and 1-pixel padding gives height 18 and width
		' 32 * 18 / 16 = 36.
		Return New Size(CInt(Image.Width * (ItemHeight / Image.Height)), ItemHeight)

	End Function

	''' <summary>
	''' Changes the caller's StringFormat in place. Measuring and drawing both call this, so text is
	''' measured with the same layout it is drawn with.
	''' </summary>
	Friend Sub FinalizeStringFormat(ByVal StringFormat As StringFormat, ByVal ItemInfo As ItemInfo)

		With StringFormat

			' No wrapping is allowed, and the text is always centered vertically and left-aligned horizontally
			.FormatFlags = .FormatFlags Or StringFormatFlags.NoWrap
			.Alignment = StringAlignment.Near
			.LineAlignment = StringAlignment.Center
			.Trimming = StringTrimming.None

			If TypeOf ItemInfo.ExtControl Is ExtListBox Then

				Dim ExtListBox As ExtListBox
				ExtListBox = CType(ItemInfo.ExtControl, ExtListBox)

				Dim Offsets(-1) As Single
				Dim PrevOffset As Integer = 0

				' Set any custom tab offsets that may exist
				If ExtListBox.UseCustomTabOffsets Then

					With ExtListBox.CustomTabOffsets
						' SetTabStops takes the distance from each stop to the previous one, not
						' absolute positions. Example: offsets 50, 120, 200 become 50, 70, 80.
						' With custom offsets off, an empty array is passed.
						ReDim Offsets(.Count - 1)

						For i As Integer = 0 To .Count - 1
							Offsets(i) = .Item(i) - PrevOffset
							PrevOffset = .Item(i)
						Next
					End With
				End If

				StringFormat.SetTabStops(0, Offsets)

			End If

		End With

	End Sub

	''' <summary>
	''' Width is the text offset, or the padded image width when TextOffset is negative, plus the
	''' text width. Height is the larger of image box and text, unless ItemHeight of 0 or more
	''' overrides it.
	''' </summary>
	Friend Sub MeasureImageAndText(ByVal e As MeasureItemEventArgs, ByVal ItemInfo As ItemInfo, _
		ByVal TextOffset As Integer, ByVal ImageSize As Size, ByVal ImagePadding As Padding, _
		ByVal ItemHeight As Integer, ByVal StringFormat As StringFormat, _
		ByVal DisplayMode As DisplayMode)
		' Determine maximum width and height of item
		Dim g As Graphics = e.Graphics
		' Pixel units keep the measured sizes in the same units as ItemWidth and ItemHeight.
		g.PageUnit = GraphicsUnit.Pixel

		' Finalize string format
		FinalizeStringFormat(StringFormat, ItemInfo)

		' Set text offset if this item cannot display both text and image
		' TextOffset = -1 indicates that the control should be auto-sized
		Dim ItemWidth As Integer = TextOffset
		Dim MeasuredHeight As Integer = 0

		' Add image size to item width and height
		If (DisplayMode And DisplayMode.ShowImage) = DisplayMode.ShowImage Then

			' Determine desired image size
			ImageSize = GetDesiredImageSize(ItemInfo.Image, ImageSize, ImagePadding, ItemHeight)

			If TextOffset < 0 Then ItemWidth = ImageSize.Width + ImagePadding.Left + ImagePadding.Right

			MeasuredHeight = ImageSize.Height + ImagePadding.Top + ImagePadding.Bottom
		End If

		' Add text size to width and height
		If (DisplayMode And DisplayMode.ShowText) = DisplayMode.ShowText Then
			' Rounded up so fractional text widths are never truncated and clipped.
			Dim TextSize As Size = Size.Ceiling(e.Graphics.MeasureString(ItemInfo.DisplayString, _
				ItemInfo.Font, New PointF(0, 0), StringFormat))

			ItemWidth += TextSize.Width
			MeasuredHeight = Math.Max(MeasuredHeight, TextSize.Height)
		End If

		' Overwrite height if ItemHeight > -1
		If ItemHeight > -1 Then MeasuredHeight = ItemHeight

		' Set ItemWidth and ItemHeight
		With e
			.ItemWidth = ItemWidth
			.ItemHeight = MeasuredHeight
		End With

	End Sub

	''' <summary>
	''' Selected items use the caller's highlight brushes. Other items use the item's own BackColor
	''' and Color.
	''' </summary>
	Friend Sub DrawImageAndText(ByVal e As DrawItemEventArgs, ByVal ItemInfo As ItemInfo, _
		ByVal TextOffset As Integer, ByVal ImageSize As Size, _
		ByVal ImagePadding As Padding, ByVal StringFormat As StringFormat, _
		ByVal DisplayMode As DisplayMode, ByVal HighlightTextBrush As SolidBrush, _
		ByVal HighlightBackgroundBrush As SolidBrush, ByVal IsDesignMode As Boolean)

		Dim g As Graphics = e.Graphics
		g.PageUnit = GraphicsUnit.Pixel

		' Finalize string format
		FinalizeStringFormat(StringFormat, ItemInfo)

		With e

			' Cache these values for faster access
			Dim Bounds As Rectangle = .Bounds
			Dim Selected As Boolean = .State.HasFlag(DrawItemState.Selected)
			Dim Focused As Boolean = .State.HasFlag(DrawItemState.Focus)

			Dim RectFill As Rectangle = New Rectangle(Bounds.Left, Bounds.Top, Bounds.Width, Bounds.Height)
			Dim BackBrush As SolidBrush

			' Determine background brush
			If Selected Then
				BackBrush = HighlightBackgroundBrush
			Else
				BackBrush = New SolidBrush(ItemInfo.BackColor)
			End If

			' Fill background
			g.FillRectangle(BackBrush, RectFill)

			' Draw image and text
			Dim TextBrush As Brush

			' Draw image
			If (DisplayMode And DisplayMode.ShowImage) = DisplayMode.ShowImage Then

				' Determine desired image size
				ImageSize = GetDesiredImageSize(ItemInfo.Image, ImageSize, ImagePadding, Bounds.Height)

				' Determine maximum available height to draw image, allowing for image padding
				Dim HAvailable As Integer = Bounds.Height - ImagePadding.Top - ImagePadding.Bottom

				' Declare location and size of image destination rectangle
				Dim rdest As Rectangle
				Dim XOffset As Integer = 0
				Dim YOffset As Integer = 0

				' If maximum alloted space is less than image height, reduce size of destination rectangle
				' Else, center image vertically
				If ImageSize.Height > HAvailable Then
					' An image taller than the padded space is shrunk, keeping its aspect ratio.
					' Example: 40x20 with 16 pixels available becomes 32x16.
					ImageSize = New Size(CInt(ImageSize.Width * (HAvailable / ImageSize.Height)), _
						HAvailable)
				Else
					' Integer division, so an odd leftover pixel ends up below the image.
					YOffset = (Bounds.Height - ImagePadding.Top - ImagePadding.Bottom - ImageSize.Height) \ 2
				End If

				' Determine starting horizontal position of image. Center image in space allowed
				If TextOffset > -1 Then XOffset = (TextOffset - ImagePadding.Left - ImagePadding.Right - _
					ImageSize.Width) \ 2

				' Create and draw the destination rectangle
				If Not ItemInfo.Image Is Nothing AndAlso _
					ImageSize.Width > 0 AndAlso ImageSize.Height > 0 Then
					' Drawn only when there is an image and both dimensions are positive, so a
					' zero-height item draws no image.
					rdest = New Rectangle(New Point(Bounds.Left + XOffset + ImagePadding.Left, _
						Bounds.Top + YOffset + ImagePadding.Top), _
						ImageSize)

					g.DrawImage(ItemInfo.Image, rdest)

				End If
			End If

			' Draw text
			' Determine text brush based on whether current item is selected
			If Selected Then
				TextBrush = HighlightTextBrush
			Else
				TextBrush = New SolidBrush(ItemInfo.Color)
			End If

			' Draw text
			If (DisplayMode And DisplayMode.ShowText) = DisplayMode.ShowText Then

				' If no text offset is supplied, set it to maximum image width + padding
				If TextOffset < 0 Then TextOffset = ImageSize.Width + ImagePadding.Left + _
					ImagePadding.Right

				g.DrawString(ItemInfo.DisplayString, ItemInfo.Font, TextBrush, _
					New Rectangle(Bounds.Left + TextOffset, Bounds.Top, Bounds.Width - TextOffset, _
					Bounds.Height), StringFormat)
			End If

			' Determine if focus rectangle should be drawn
			If Focused Then
				' XOR with FFFFFF inverts RGB and keeps alpha, so the dotted focus frame contrasts
				' with the fill. Example: white FFFFFFFF gives black FF000000.
				Dim Pen As New System.Drawing.Pen(System.Drawing.Color.FromArgb(BackBrush.Color.ToArgb Xor &HFFFFFF))
				Pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot

				' Draw rectangle
				g.DrawRectangle(Pen, RectFill)
				Pen.Dispose()

			Else
				' Without focus the border is redrawn in the background color, which erases a
				' focus frame left from an earlier draw.
				Using BorderPen As New Pen(BackBrush.Color)
					g.DrawRectangle(BorderPen, RectFill)
				End Using
			End If

			' The brushes made above for an unselected item are released; the highlight brushes
			' belong to the control.
			If Not Selected Then BackBrush.Dispose() : TextBrush.Dispose()
		End With

	End Sub

	''' <summary>
	''' A name is accepted only if the type of the first item's value has a property by that name. An empty list
	''' accepts any name unchecked. When no match is found, the current DisplayMember is kept.
	''' </summary>
	Friend Function GetNewDisplayMember(ByVal ExtControl As ListControl, _
		ByVal TrialDisplayMember As String) As String
		' Determine whether property named TrialDisplayMember exists in Items instance held by ExtListBox or ExtComboBox

		If String.IsNullOrEmpty(TrialDisplayMember) Then
			Return ""
		End If

		' Declare info about item type
		Dim ItemType As Type = Nothing

		' Declare info about property
		Dim PropertyInfo As Reflection.PropertyInfo = Nothing

		' Declare status of existing property
		Dim CurrentDisplayMember As String = GetDisplayMember(ExtControl)

		Try
			' Get property information for object contained in listbox
			If TypeOf ExtControl Is ExtListBox Then
				Dim el As ExtListBox = CType(ExtControl, ExtListBox)
				If el.Items.Count = 0 Then Return TrialDisplayMember
				ItemType = If(el.Items(0).Value, el.Items(0)).GetType
			ElseIf TypeOf ExtControl Is ExtComboBox Then
				Dim ec As ExtComboBox = CType(ExtControl, ExtComboBox)
				If ec.Items.Count = 0 Then Return TrialDisplayMember
				ItemType = If(ec.Items(0).Value, ec.Items(0)).GetType
			End If

			' Search for new name
			PropertyInfo = ItemType.GetProperty(TrialDisplayMember)

			' New property found. Set ExtControl.DisplayMember to the new name
			If Not PropertyInfo Is Nothing Then Return TrialDisplayMember

			Return CurrentDisplayMember

		Catch ex As Reflection.AmbiguousMatchException
			' Attempt to find new name matching only current class
			Try
				' Retried with DeclaredOnly after an ambiguous match. A second ambiguity keeps the
				' current member.
				PropertyInfo = ItemType.GetProperty(TrialDisplayMember, Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)

				' New property found. Set ExtControl.DisplayMember to the new name
				If Not PropertyInfo Is Nothing Then Return TrialDisplayMember

				Return CurrentDisplayMember

			Catch ex2 As Reflection.AmbiguousMatchException
				Return CurrentDisplayMember
			End Try
		End Try
	End Function

	''' <summary>
	''' Handles null values for ItemInfo argument.
	''' </summary>
	''' <param name="ItemInfo">The ItemInfo parameter to evaluate</param>
	''' <returns>An instance of ItemInfo. If ItemInfo contains a null reference, then an empty ItemInfo structure will be
	''' returned.
	''' </returns>
	Friend Function GetNormalizedItemInfo(ByVal ExtControl As ListControl, _
		ByVal ItemInfo As ItemInfo) As ItemInfo

		' Four cases: Nothing gets a blank item, an unowned item is claimed, an item already owned
		' by this control is returned as is, and an item owned by another control is copied.
		VerifyControlType(ExtControl, ControlVerificationFlags.MustBeEither)

		If ItemInfo Is Nothing Then
			' Return empty structure if no values were specified
			ItemInfo = New ItemInfo("", Nothing, Nothing, Color.Empty, Color.Empty)
			ItemInfo.ExtControl = ExtControl

		ElseIf ItemInfo.ExtControl Is Nothing Then
			' Assign supported control to input structure
			ItemInfo.ExtControl = ExtControl

		ElseIf ExtControl Is ItemInfo.ExtControl Then
			Return ItemInfo

		Else
			' Handle a condition where a single ItemInfo structure is shared between multiple controls
			ItemInfo = ItemInfo.Copy()
			ItemInfo.ExtControl = ExtControl

		End If

		Return ItemInfo

	End Function

	Friend Function GetNormalizedItemInfo(ByVal ExtControl As ListControl, ByVal Value As Object, _
		ByVal Image As Image, ByVal Font As Font, ByVal Color As Color, ByVal BackColor As Color) As ItemInfo
		Return GetNormalizedItemInfo(ExtControl, New ItemInfo(Value, Image, Font, Color, BackColor))
	End Function

	Friend Function GetNormalizedItemInfoList(ByVal ExtControl As ListControl, ByVal ItemInfo() As _
		ItemInfo) As ItemInfo()
		For i As Integer = 0 To ItemInfo.Length - 1
			ItemInfo(i) = GetNormalizedItemInfo(ExtControl, ItemInfo(i))
		Next

		Return ItemInfo
	End Function

	''' <summary>
	''' Each attribute may be Nothing (all empty), one value (repeated for every item) or an array.
	''' A shorter array is padded with Nothing or Color.Empty and a longer one is truncated. Any
	''' other type throws ArgumentException.
	''' </summary>
	Public Function GetNormalizedItemInfoList(ByVal ExtControl As ListControl, ByVal Values() As Object, ByVal Images As Object, _
		ByVal Fonts As Object, ByVal Colors As Object, ByVal BackColors As Object) As ItemInfo()

		' Values must not be Nothing. An empty Values array yields an empty result.
		Dim Count As Integer = Values.Length

		Dim ImagesArray() As Image
		Dim FontsArray() As Font
		Dim ColorsArray() As Color
		Dim BackColorsArray() As Color

		' Determine type of Images
		Select Case True
			Case Images Is Nothing
				ReDim ImagesArray(Count - 1)
			Case TypeOf Images Is Image
				ReDim ImagesArray(Count - 1)
				Dim TempImage As Image = CType(Images, Image)
				For i As Integer = 0 To Count - 1
					ImagesArray(i) = TempImage
				Next
			Case TypeOf Images Is Image()
				ImagesArray = CType(Images, Image())
				' ReDim Preserve builds a new array, so the caller's array keeps its length.
				ReDim Preserve ImagesArray(Count - 1)
			Case Else
				Throw New ArgumentException("Invalid type for Image parameter!")
		End Select

		' Determine type of Font
		Select Case True
			Case Fonts Is Nothing
				ReDim FontsArray(Count - 1)
			Case TypeOf Fonts Is Font
				ReDim FontsArray(Count - 1)
				Dim TempFont As Font = CType(Fonts, Font)
				For i As Integer = 0 To Count - 1
					FontsArray(i) = TempFont
				Next
			Case TypeOf Fonts Is Font()
				FontsArray = CType(Fonts, Font())
				ReDim Preserve FontsArray(Count - 1)
			Case Else
				Throw New ArgumentException("Invalid type for Font parameter!")
		End Select

		' Determine type of Color
		Select Case True
			Case Colors Is Nothing
				ReDim ColorsArray(Count - 1)
			Case TypeOf Colors Is Color
				ReDim ColorsArray(Count - 1)
				Dim TempColor As Color = CType(Colors, Color)
				For i As Integer = 0 To Count - 1
					ColorsArray(i) = TempColor
				Next
			Case TypeOf Colors Is Color()
				ColorsArray = CType(Colors, Color())
				ReDim Preserve ColorsArray(Count - 1)
			Case Else
				Throw New ArgumentException("Invalid type for Color parameter!")
		End Select

		' Determine type of BackColor(s)
		Select Case True
			Case BackColors Is Nothing
				ReDim BackColorsArray(Count - 1)
			Case TypeOf BackColors Is Color
				ReDim BackColorsArray(Count - 1)
				Dim TempColor As Color = CType(BackColors, Color)
				For i As Integer = 0 To Count - 1
					BackColorsArray(i) = TempColor
				Next
			Case TypeOf BackColors Is Color()
				BackColorsArray = CType(BackColors, Color())
				ReDim Preserve BackColorsArray(Count - 1)
			Case Else
				Throw New ArgumentException("Invalid type for BackColor parameter!")
		End Select

		' Initialize ItemInfo array using information from the input arguments
		Dim InfoList(Count - 1) As ItemInfo
		For i As Integer = 0 To Count - 1
			InfoList(i) = New ItemInfo(Values(i), ImagesArray(i), FontsArray(i), ColorsArray(i), _
				BackColorsArray(i))
		Next

		Return GetNormalizedItemInfoList(ExtControl, InfoList)
	End Function

	''' <summary>
	''' Nothing yields "". Known types are read through their own DisplayMember.
	''' </summary>
	Friend Function GetDisplayMember(ByVal ExtControl As ListControl) As String
		' Get DisplayMember value given an instance of either an ExtListBox or ExtComboBox

		If ExtControl Is Nothing Then
			Return ""
		ElseIf TypeOf ExtControl Is ExtListBox Then
			Return CType(ExtControl, ExtListBox).DisplayMember
		ElseIf TypeOf ExtControl Is ExtComboBox Then
			Return CType(ExtControl, ExtComboBox).DisplayMember
		Else
			Return ExtControl.DisplayMember
		End If

	End Function

	Friend Function GetValueMember(ByVal ExtControl As ListControl) As String
		' Get ValueMember value given an instance of either an ExtListBox or ExtComboBox

		If ExtControl Is Nothing Then
			Return ""
		ElseIf TypeOf ExtControl Is ExtListBox Then
			Return CType(ExtControl, ExtListBox).ValueMember
		ElseIf TypeOf ExtControl Is ExtComboBox Then
			Return CType(ExtControl, ExtComboBox).ValueMember
		Else
			Return ExtControl.ValueMember
		End If

	End Function

	''' <summary>
	''' Returns the ValueMember property of Value via reflection. With no ValueMember, no such
	''' property or any exception, Value itself is returned, so a Nothing Value returns Nothing.
	''' </summary>
	Friend Function GetSelectedValue(ByVal ItemInfo As ItemInfo) As Object
		' Get a ValueMember property value given an instance of an ItemInfo structure

		If ItemInfo Is Nothing Then Return Nothing

		With ItemInfo
			Dim ValueMember As String = GetValueMember(.ExtControl)

			If String.IsNullOrEmpty(ValueMember) Then Return .Value
			Dim Found As Reflection.PropertyInfo

			Try
				Found = .Value.GetType.GetProperty(ValueMember)

				If Not Found Is Nothing Then
					Return Found.GetValue(.Value, Nothing)
				Else
					Return .Value
				End If

			Catch ex As Reflection.AmbiguousMatchException
				Try
					Found = .Value.GetType.GetProperty(ValueMember, Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)

					If Not Found Is Nothing Then
						Return Found.GetValue(.Value, Nothing)
					Else
						Return .Value
					End If

				Catch ex2 As Reflection.AmbiguousMatchException
					Return .Value

				Catch ex2 As Exception
					Return .Value
				End Try

			Catch ex As Exception
				Return .Value
			End Try
		End With

	End Function


	''' <summary>
	''' Nothing returns Nothing. IListSource is checked before IList, so a type implementing both
	''' yields GetList's result. Any other type throws.
	''' </summary>
	Friend Function GetDataSourceList(ByVal DataSource As Object) As System.Collections.IList
		' Return instance of IListSource or IList depending on which interface is actually present

		Dim ret As System.Collections.IList = Nothing

		If TypeOf DataSource Is System.ComponentModel.IListSource Then
			Dim ListSource As System.ComponentModel.IListSource = _
				CType(DataSource, System.ComponentModel.IListSource)
			ret = CType(ListSource.GetList, System.Collections.IList)

		ElseIf TypeOf DataSource Is System.Collections.IList Then
			ret = CType(DataSource, System.Collections.IList)

		ElseIf Not DataSource Is Nothing Then
			Throw New ArgumentException("Data source does not implement IList or IListSource!")

		End If

		Return ret
	End Function

	''' <summary>
	''' Compare an Entry and a search string passed to it.
	''' </summary>
	''' <param name="Entry">The entry to compare to SearchString.</param>
	''' <param name="SearchString">The string to compare with Entry.</param>
	''' <param name="SearchLength">The length of string to compare. If SearchLength is less than 0, then the entire
	''' string is compared.
	''' </param>
	''' <returns>Similar to String.Compare, returns a negative number if Entry precedes SearchString alphabetically,
	''' 0 if Entry matches SearchString, and a positive value if Entry follows SearchString alphabetically.
	''' </returns>
	Friend Function CompareEntryToSearchString(ByVal Entry As ItemInfo, _
		ByVal SearchString As String, ByVal SearchLength As Integer) As Integer
		' Case-insensitive prefix match. Example: entry "Apple", search "ap", length 2 compares
		' "Ap" with "ap" and returns 0. An entry no longer than SearchLength is compared whole.
		Dim EntryString As String = Entry.DisplayString

		If SearchLength > -1 AndAlso Not String.IsNullOrEmpty(EntryString) AndAlso _
			EntryString.Length > SearchLength Then
			Return String.Compare(EntryString.Substring(0, SearchLength), SearchString, True)
		Else
			Return String.Compare(EntryString, SearchString, True)
		End If
	End Function

	''' <summary>
	''' Validate the type of ExtControl and throw an appropriate exception if the contents do not meet expectations.
	''' </summary>
	''' <param name="ExtControl">The control to check.</param>
	''' <param name="WhatToCheckFor">The attributes of ExtControl to compare.</param>
	Friend Sub VerifyControlType(ByVal ExtControl As ListControl, _
		Optional ByVal WhatToCheckFor As ControlVerificationFlags = ControlVerificationFlags.MustBeEither)

		' Perform checks
		If ExtControl Is Nothing Then
			' A Nothing control is rejected only when NotNull is set; otherwise it passes every
			' check.
			If WhatToCheckFor.HasFlag(ControlVerificationFlags.NotNull) Then
				Throw New ArgumentNullException("A control instance must be specified!")
			Else
				Return
			End If

		ElseIf WhatToCheckFor.HasFlag(ControlVerificationFlags.ExtListBox Or ControlVerificationFlags.ExtComboBox) Then
			' HasFlag with both bits is true only when both are set, so that combination accepts
			' either type. Single-bit checks are reached only otherwise.
			If Not TypeOf ExtControl Is ExtListBox AndAlso Not TypeOf ExtControl Is ExtComboBox Then
				Throw New InvalidCastException("Control type must be ExtListBox or ExtComboBox!")
			End If

		ElseIf WhatToCheckFor.HasFlag(ControlVerificationFlags.ExtListBox) Then
			If Not TypeOf ExtControl Is ExtListBox Then
				Throw New InvalidCastException("Control type must be ExtListBox!")
			End If

		ElseIf WhatToCheckFor.HasFlag(ControlVerificationFlags.ExtComboBox) Then
			If Not TypeOf ExtControl Is ExtComboBox Then
				Throw New InvalidCastException("Control type must be ExtComboBox!")
			End If

		End If
	End Sub

	''' <summary>
	''' Returns Nothing for Nothing or any other control type.
	''' </summary>
	Friend Function GetDefaultImage(ByVal ExtControl As ListControl) As Image
		Dim ret As Image = Nothing

		If TypeOf ExtControl Is ExtListBox Then
			ret = CType(ExtControl, ExtListBox).DefaultImage
		ElseIf TypeOf ExtControl Is ExtComboBox Then
			ret = CType(ExtControl, ExtComboBox).DefaultImage
		End If

		Return ret
	End Function

	Friend Function GetCopyOfImage(ByVal Image As Image) As Image
		If Image Is Nothing Then Return Nothing
		' Returns a new Bitmap independent of the source, which the caller owns.
		Return New Bitmap(Image)
	End Function

End Module
