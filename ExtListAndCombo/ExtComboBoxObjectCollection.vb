Option Explicit On
Option Strict On

Imports System.ComponentModel

Partial Public Class ExtComboBox

  ''' <summary>
  ''' Every entry stored is a normalized ItemInfo. All operations act on the owner's base item list,
  ''' not on this instance's own storage.
  ''' </summary>
  Public Class ObjectCollection
    Inherits System.Windows.Forms.ComboBox.ObjectCollection

#Region "ECB ObjectCollection Members/Properties"

    Private ReadOnly ecbExtComboBox As ExtComboBox

#End Region

#Region "ECB ObjectCollection Constructors"

    Public Sub New(ByVal ExtComboBox As ExtComboBox)
      MyBase.New(ExtComboBox)
      Me.ecbExtComboBox = ExtComboBox
    End Sub

    Public Sub New(ByVal ExtComboBox As ExtComboBox, ItemCollection As ExtComboBox.ObjectCollection, Optional ByVal Images As Object = Nothing, Optional ByVal Fonts As Object = Nothing, Optional ByVal Colors As Object = Nothing, Optional ByVal BackColors As Object = Nothing)
      MyBase.New(ExtComboBox)
      Me.ecbExtComboBox = ExtComboBox
      ' Clear acts on the owner's base list, so building a collection for a combo box first
      ' empties that combo box.
      Clear()
      AddRange(ItemCollection, Images, Fonts, Colors, BackColors)
    End Sub

    Public Sub New(ByVal ExtComboBox As ExtComboBox, ByVal Items As ItemInfo())
      MyBase.New(ExtComboBox)
      Me.ecbExtComboBox = ExtComboBox
      Clear()
      AddRange(Items)
    End Sub

#End Region

#Region "ECB ObjectCollection Private Functions"

    Private Sub AdjustAnyHorizontalScrollbar()
      With Me.ecbExtComboBox
        ' Reassigning -1 makes the control measure all entries again. A fixed extent is left
        ' unchanged.
        If .DropDownHorizontalExtent = -1 Then .DropDownHorizontalExtent = -1 ' reset any auto scrollbar extent
      End With
    End Sub

    Private Function BaseCollection() As System.Windows.Forms.ComboBox.ObjectCollection
      ' The cast to ComboBox reaches the base Items property. The shadowed Items would return this
      ' collection and recurse.
      Return CType(Me.ecbExtComboBox, ComboBox).Items
    End Function

#End Region

#Region "ECB ObjectCollection Custom Properties and Methods"
#Region "ObjectCollection Item"

    ''' <summary>
    '''ItemInfo in collection indexed with Object, Image, Font,ForeColor, and BackColor.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("Object, image, font, and colors for list item"),
    Category("Data")>
    Default Public Overloads Property [ItemInfo](ByVal index As Integer) As ItemInfo
      Get
        Return CType(Me.BaseCollection.Item(index), ItemInfo)
      End Get
      Set(ByVal value As ItemInfo)
        ' Normalizing fills in the default image, font and colours before the entry is stored.
        value = GetNormalizedItemInfo(Me.ecbExtComboBox, value)
        Me.BaseCollection.Item(index) = value
        Me.AdjustAnyHorizontalScrollbar()
      End Set
    End Property
    ''' <summary>
    ''' Value for item at given index.
    ''' </summary>
    ''' <param name="index">Given index.</param>
    ''' <value></value>
    ''' <returns>Item at given index (value only).</returns>
    ''' <remarks>
    ''' Allows you to get item values using index but not set item values in this way by simply
    ''' setting an ordinary object instead of the Item.
    ''' </remarks>
    Public Overrides Property Item(ByVal index As Integer) As Object
      Get
        Return ItemInfo(index).Value
      End Get
      Set(ByVal value As Object)
        ' Replaces the entry with one holding the new value and keeps its image, font and
        ' colours.
        Dim Old As ItemInfo = Me.ItemInfo(index)
        Me.ItemInfo(index) = New ItemInfo(value, Old.Image, Old.Font, Old.Color, Old.BackColor)
      End Set
    End Property

#End Region


#Region "ObjectCollection Count"


    ''' <summary>
    ''' Number of items in collection (of ItemInfo).
    ''' </summary>
    ''' <value></value>
    ''' <returns>The number of items in the combo-box.</returns>
    ''' <remarks></remarks>
    Public Overloads ReadOnly Property Count As Integer
      Get
        Return Me.BaseCollection.Count
      End Get
    End Property

#End Region

#Region "Clear, Add, AddRange Items"


    ''' <summary>
    ''' Clear all items from combo box.
    ''' </summary>
    ''' <remarks></remarks>
    ''' <remarks>Lets combo box update itself after each kind of action.</remarks>
    Public Overloads Sub Clear()
      ' An empty list is left alone, and no width measurement is run.
      If Me.Count > 0 Then
        Me.BaseCollection.Clear()
        Me.AdjustAnyHorizontalScrollbar()
      End If
    End Sub

    ''' <summary>
    ''' Add one item to the combo box.
    ''' </summary>
    ''' <param name="NewItem">Item to add.</param>
    ''' <returns>Integer indicating an insertion point.</returns>
    ''' <remarks></remarks>
    Public Overloads Function Add(ByVal NewItem As ItemInfo) As Integer
      Dim item = GetNormalizedItemInfo(Me.ecbExtComboBox, NewItem)
      ' The index comes from the base list, so with Sorted on it is the sorted position.
      Dim retVal As Integer = Me.BaseCollection.Add(item)
      Me.AdjustAnyHorizontalScrollbar()
      Return retVal
    End Function


    ''' <summary>
    ''' Add new object, image (empty default), font (combo font default), and color (combo default) to the item list
    ''' All normalized ItemInfo items are added to the list to be displayed by the combo box.
    ''' </summary>
    ''' <param name="Value">The object to add to the combo box.</param>
    ''' <param name="Image">Optional image for added item.</param>
    ''' <param name="Font">Optional font for added item.</param>
    ''' <param name="Color">Optional color for display string for added item.</param>
    ''' <param name="BackColor">Optional background color for added item.</param>
    ''' <returns>The zero-based index of the newly added item.</returns>
    ''' <remarks>If Nothing is specified for image, it is replaced by a copy of DefaultImage; 
    ''' if Nothing is specified for font, it is replaced by the combo box font; if Nothing is specified
    ''' for color, it is set to System.Color.Empty (same color as the foreground color of the combo box).</remarks>
    Public Overloads Function Add(ByVal Value As Object, Optional ByVal Image As Image = Nothing, Optional ByVal Font As Font = Nothing, Optional ByVal Color As Color = Nothing, Optional ByVal BackColor As Color = Nothing) As Integer
      ' A Color argument left out is Color.Empty, which draws in the combo box colours.
      Dim item As New ItemInfo(Value, Image, Font, Color, BackColor)
      Return Add(item)
    End Function


    ''' <summary>
    ''' Add an item to the combo box at a particular index.
    ''' </summary>
    ''' <param name="index">Index to insert item.</param>
    ''' <param name="NewItem">Item to add.</param>
    ''' <remarks></remarks>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal NewItem As ItemInfo)
      Dim item = GetNormalizedItemInfo(Me.ecbExtComboBox, NewItem)
      Me.BaseCollection.Insert(index, item)
      Me.AdjustAnyHorizontalScrollbar()
    End Sub


    ''' <summary>
    ''' Inserts an object, image (empty default), font (combo font default), and color (combo default) into the item list before a particular index location
    ''' All normalized ItemInfo items are inserted into the list to be displayed by the combo box.
    ''' </summary>
    ''' <param name="index">Index of list before which to insert.</param>
    ''' <param name="Value">Value of item to insert.</param>
    ''' <param name="Image">Image of item to insert.</param>
    ''' <param name="Font">Font used (of text) on item to insert.</param>
    ''' <param name="Color">Foreground color of text on item to insert.</param>
    ''' <param name="BackColor">Background color of item to insert.</param>
    ''' <remarks>If Nothing is specified for image, it is replaced by a copy of DefaultImage; 
    ''' if Nothing is specified for font, it is replaced by the combo box font; if Nothing is specified
    ''' for color, it is set to System.Color.Empty (same color as the foreground color of the combo box).</remarks>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal Value As Object, Optional ByVal Image As Image = Nothing, Optional ByVal Font As Font = Nothing, Optional ByVal Color As Color = Nothing, Optional ByVal BackColor As Color = Nothing)
      Dim item As New ItemInfo(Value, Image, Font, Color, BackColor)
      Insert(index, item)
    End Sub


    ''' <summary>
    ''' Adds an array of items to the combo box(does not appear to reset background color).
    ''' </summary>
    ''' <param name="NewItems">Array of ItemInfo items to add.</param>
    ''' <remarks>Method appears to have a bug: does not reset background to default after adding subsequent items with a different background.</remarks>
    Public Overloads Sub AddRange(ByVal NewItems() As ItemInfo)
      ' Nothing or an empty array adds nothing and skips the width measurement.
      If NewItems IsNot Nothing AndAlso NewItems.Length > 0 Then
        NewItems = GetNormalizedItemInfoList(Me.ecbExtComboBox, NewItems)
        Me.BaseCollection.AddRange(NewItems)
        Me.AdjustAnyHorizontalScrollbar()
      End If
    End Sub


    ''' <summary>
    ''' Adds the items of an object array to the end of the list of items in the ExtComboBox.
    ''' </summary>
    ''' <param name="Values">The items to add to the end of the ExtComboBox's list of items.</param>
    ''' <param name="Images">The images to use for the matching item.</param>
    ''' <param name="Fonts">The fonts to use for the text of the matching item.</param>
    ''' <param name="Colors">The foreground colors to use for the items.</param>
    ''' <param name="BackColors">The background colors to use for the matching item.</param>
    ''' <remarks>
    ''' All items are presumed to be of type value (object) unless they are Images, Fonts, or Colors which
    '''  are of the specified appropriate type or Nothing. An item is added for all objects, so they all must
    '''  be convertible to the type defined by the .ValueMember property of the data source. The values for the item value, image, font, and color can be of a subtype of the 
    '''  appropriate defined ItemInfo type (convertible), a type that can safely be converted to the
    '''  appropriate ItemInfo type (Font, or Color) by calling the appropriate function (ToXXX), a callback 
    '''  type used to generate an appropriate ItemInfo type for the item (e.g. DataRowView), or Nothing. If 
    '''  Nothing is specified for an image, the value of DefaultImage is used. If Nothing is specified for 
    ''' a font it is replaced by combo box Font, and if it is Nothing for a color, it is replaced by combo box color.
    ''' </remarks>
    Public Overloads Sub AddRange(ByVal Values() As Object, Optional ByVal Images As Object = Nothing, Optional ByVal Fonts As Object = Nothing, Optional ByVal Colors As Object = Nothing, Optional ByVal BackColors As Object = Nothing)
      Dim ItemInfoArray() As ItemInfo = GetNormalizedItemInfoList(Me.ecbExtComboBox, Values, Images, Fonts, Colors, BackColors)
      Call AddRange(ItemInfoArray)
    End Sub

    ''' <summary>
    ''' Adds the items of a combo box object collection to a combo box,
    ''' converting to item info objects (see AddRange(Values as Object ())as necessary).
    ''' </summary>
    ''' <param name="ItemCollection">Item collection to add to combo box's collection.</param>
    ''' <param name="Images">Images for object collection.</param>
    ''' <param name="Fonts">Fonts for object collection.</param>
    ''' <param name="Colors">Colors for object collection.</param>
    ''' <param name="BackColors">Background colors for object collection.</param>
    ''' <remarks>
    ''' The presentation attributes are only used for a collection that is not an ExtComboBox collection.
    ''' </remarks>
    Public Overloads Sub AddRange(ByVal ItemCollection As System.Windows.Forms.ComboBox.ObjectCollection, Optional ByVal Images As Object = Nothing, Optional ByVal Fonts As Object = Nothing, Optional ByVal Colors As Object = Nothing, Optional ByVal BackColors As Object = Nothing)
      ' Entries from another ExtComboBox are already ItemInfo and are added as they are. The
      ' image, font and colour arguments apply only to other collections.
      If TypeOf ItemCollection Is ExtComboBox.ObjectCollection Then
        Dim Items() As ItemInfo = DirectCast(ItemCollection, ExtComboBox.ObjectCollection).ToArray()
        AddRange(Items)
      Else
        ' A zero-length array is built for an empty collection, since the upper bound is -1.
        Dim objects(ItemCollection.Count - 1) As Object
        For Idx As Integer = 0 To ItemCollection.Count - 1
          objects(Idx) = ItemCollection.Item(Idx)
        Next Idx
        AddRange(objects, Images, Fonts, Colors, BackColors)
      End If
    End Sub

#End Region

#Region "Contains, IndexOf in ECB ObjectCollection"

    ''' <summary>
    ''' Return true if object exists in the list.
    ''' </summary>
    ''' <param name="ListItem">List item to look for.</param>
    ''' <returns>True if list item in collection.</returns>
    ''' <remarks></remarks>
    Public Overloads Function Contains(ByVal ListItem As Object) As Boolean
      Return IndexOf(ListItem) > -1
    End Function

    ''' <summary>
    ''' Returns the zero-based index of the first occurrence of value. 
    ''' </summary>
    ''' <param name="ListItem">The object to locate the collection.</param>
    ''' <returns>Zero-based index of the first occurrence of value if found in the collection; otherwise, -1. 
    ''' The search starts at the first entry in the collection and ends at the last entry.</returns>
    ''' <remarks></remarks>
    Public Overloads Function IndexOf(ByVal ListItem As Object) As Integer
      For idx As Integer = 0 To Me.Count - 1
        ' Compares entry values, not ItemInfo objects, and returns the first match.
        If Me.ItemInfo(idx).Value.Equals(ListItem) Then Return idx
      Next idx
      Return -1
    End Function


#End Region

#Region "Removing ECB ObjectCollection Items"

    Public Overloads Sub Remove(ByVal ListItem As Object)
      Dim index As Integer = IndexOf(ListItem)
      ' Removing a value that is not in the list does nothing.
      If index > -1 Then
        RemoveAt(index)
      End If
    End Sub

    ''' <summary>
    ''' Removes the ExtComboBox item at a given index from this ExtComboBox.
    ''' </summary>
    ''' <param name="Index">The item index you want to remove.</param>
    ''' <remarks></remarks>
    Public Overloads Sub RemoveAt(ByVal Index As Integer)
      Me.BaseCollection.RemoveAt(Index)
      Me.AdjustAnyHorizontalScrollbar()
    End Sub

#End Region

#Region "CopyTo and ToArray in ECB ObjectCollection"

    ''' <summary>
    ''' Copies the list ExtComboBox items to a compatible one-dimensional System.Array, starting at a particular index of the target array.
    ''' </summary>
    ''' <param name="location">The one-dimensional array that is the destination of the ExtComboBox items. 
    ''' System.Array lower bound must be zero, and it must be single dimensional.</param>
    ''' <param name="index">The zero-based index in the target array at which storage begins.</param>
    ''' <remarks></remarks>
    Public Overloads Sub CopyTo(ByVal location() As Object, ByVal index As Integer)
      For idx As Integer = 0 To Me.Count - 1
        ' Copies entry values, not ItemInfo. The target needs room for Count elements starting at
        ' index.
        location(index + idx) = Item(idx)
      Next idx
    End Sub

    ''' <summary>
    ''' Copies all ItemInfo items from the ExtComboBox list into an array of ItemInfo
    ''' </summary>
    ''' <param name="location">Array location to container (destination) (must be large enough).</param>
    ''' <param name="index">Index of location for copying.</param>
    ''' <remarks></remarks>
    Public Overloads Sub CopyTo(ByVal location() As ItemInfo, ByVal index As Integer)
      For idx As Integer = 0 To Me.Count - 1
        location(index + idx) = Me.ItemInfo(idx)
      Next idx
    End Sub


    ''' <summary>
    ''' Lists the items in the ExtComboBox collection as an array of ItemInfo types.
    ''' </summary>
    ''' <returns>Array of current items in the collection.</returns>
    ''' <remarks></remarks>
    Public Overloads Function ToArray() As ItemInfo()
      ' An empty list gives a zero-length array.
      Dim items(Me.Count - 1) As ItemInfo
      For Idx As Integer = 0 To Me.Count - 1
        items(Idx) = Me.ItemInfo(Idx)
      Next Idx
      Return items
    End Function

#End Region
#End Region

  End Class

End Class
