' Holds the editable look of one list item: its text, image, font, text color and background
' color. A list control supplies defaults for these. Each setter replaces Nothing or Color.Empty
' with the control's default image, font, fore color or back color, so defaults are resolved once
' at assignment rather than on every read. ToItemInfo and the ItemInfo constructor convert between
' this template and the ItemInfo form.
Imports System.ComponentModel
Imports System.Drawing.Design

<Serializable()> _
<Browsable(True)> _
<DefaultProperty("Value")> _
Class ItemTemplate
	Private ittpValue As String
	Private ittpImage As Image
	Private ittpFont As Font
	Private ittpColor As Color
	Private ittpBackColor As Color

	''' <summary>
	''' Excluded from serialization, so a deserialized template has no control, and its setters then
	''' store Nothing or Empty values as given.
	''' </summary>
	<NonSerialized()> _
	Private ittpExtControl As ListControl

	' Construction
	Friend Sub New(ByVal ExtControl As ListControl, ByVal Value As String, ByVal Image As Image, ByVal Font As Font, _
		ByVal Color As Color, ByVal BackColor As Color)

		' Control must be either an ExtListBox or an ExtComboBox and is stored only to get the default font,
		' and to provide to user when selected
		VerifyControlType(ExtControl, ControlVerificationFlags.MustBeEither)
		' Must be stored before the property assignments below, because each setter falls back to
		' the control's defaults only when this field is set.
		ittpExtControl = ExtControl

		Me.Value = Value
		Me.Image = Image
		Me.Font = Font
		Me.Color = Color
		Me.BackColor = BackColor

	End Sub

	Friend Sub New(ByVal ItemInfo As ItemInfo)
		' ItemInfo.Value must not be Nothing here, since ToString is called on it.
		Me.New(ItemInfo.ExtControl, ItemInfo.Value.ToString, ItemInfo.Image, ItemInfo.Font, ItemInfo.Color, _
			ItemInfo.BackColor)
	End Sub

	' Read-only properties returning private data
	<Browsable(False)> _
	Friend ReadOnly Property ExtControl() As ListControl
		Get
			Return ittpExtControl
		End Get
	End Property

	' Exposed properties
	<Category("Current Item Information")> _
	<Description("Value for current item (text)")> _
	Public Property Value() As String
		Get
			Return ittpValue
		End Get
		Set(ByVal value As String)
			' Nothing becomes an empty string, so ToString never calls a method on a null value.
			If value Is Nothing Then
				ittpValue = ""
			Else
				ittpValue = value
			End If
		End Set
	End Property

	<Category("Current Item Information")> _
	<Description("Image for current item")> _
	<Editor(GetType(ImageEditor), GetType(UITypeEditor))> _
	Public Property Image() As Image
		Get
			Return ittpImage
		End Get
		Set(ByVal value As Image)
			If value Is Nothing AndAlso Not ittpExtControl Is Nothing Then
				ittpImage = GetDefaultImage(ittpExtControl)
			Else
				ittpImage = value
			End If
		End Set
	End Property

	<Category("Current Item Information")> _
	<Description("Font for current item")> _
	Public Property Font() As Font
		Get
			Return ittpFont
		End Get
		Set(ByVal value As Font)
			If value Is Nothing AndAlso Not ittpExtControl Is Nothing Then
				ittpFont = ittpExtControl.Font
			Else
				ittpFont = value
			End If
		End Set
	End Property

	<Category("Current Item Information")> _
	<Description("Text color for current item")> _
	Public Property Color() As Color
		Get
			Return ittpColor
		End Get
		Set(ByVal value As Color)
			' Color.Empty means "unset"; any real color, even black, is kept as given.
			If value = Color.Empty AndAlso Not ittpExtControl Is Nothing Then
				ittpColor = ittpExtControl.ForeColor
			Else
				ittpColor = value
			End If
		End Set
	End Property

	<Category("Current Item Information")> _
	<Description("Background color for current item")> _
	Public Property BackColor() As Color
		Get
			Return ittpBackColor
		End Get
		Set(ByVal value As Color)
			If value = Color.Empty AndAlso Not ittpExtControl Is Nothing Then
				ittpBackColor = ittpExtControl.BackColor
			Else
				ittpBackColor = value
			End If
		End Set
	End Property

	' Return a copy of the existing object
	Friend Function Copy() As ItemTemplate
		' Passes the already-resolved fields through the constructor; the Image and Font objects
		' are shared with this template, not duplicated.
		Return New ItemTemplate(ittpExtControl, ittpValue, ittpImage, ittpFont, ittpColor, ittpBackColor)
	End Function

	Friend Function ToItemInfo() As ItemInfo
		Dim ret As New ItemInfo(ittpValue, ittpImage, ittpFont, ittpColor, ittpBackColor)
		' The ItemInfo constructor takes no control, so the link is assigned afterwards to keep
		' the item tied to the same control.
		ret.ExtControl = ittpExtControl
		Return ret
	End Function

	Public Overrides Function ToString() As String
		Return ittpValue.ToString
	End Function

End Class
