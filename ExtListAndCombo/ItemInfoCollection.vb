' Keeps an ordered list of ItemInfo entries bound to one list control. Every inserted or replaced
' entry is normalized against that control, and any edit sets a change flag. Collection(Of T)
' sends Add, Insert, indexer assignment, Remove and Clear through the overridden methods, so every
' one of those paths is covered. AddRange normalizes the whole array first and then adds each
' item, which also passes through InsertItem. IsChanged stays True until something assigns False.
Imports System.Collections.ObjectModel
Imports System.Windows.Forms

<Serializable()> Public Class ItemInfoCollection
    Inherits Collection(Of ItemInfo)

#Region "Backing fields"

    <NonSerialized()> Private iicExtControl As ListControl
    <NonSerialized()> Private iicIsChanged As Boolean = False

#End Region

#Region "Friend properties"

    Friend ReadOnly Property ExtControl() As ListControl
        Get
            Return iicExtControl
        End Get
    End Property

    Friend Property IsChanged() As Boolean
        Get
            Return iicIsChanged
        End Get
        Set(ByVal value As Boolean)
            iicIsChanged = value
        End Set
    End Property

#End Region

#Region "Protected methods"

    Protected Overrides Sub ClearItems()
        ' Clearing an already empty collection does not count as a change.
        If Me.Count > 0 Then
            MyBase.ClearItems()
            iicIsChanged = True
        End If
    End Sub

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ItemInfo)
        MyBase.InsertItem(index, GetNormalizedItemInfo(iicExtControl, item))
        iicIsChanged = True
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        MyBase.RemoveItem(index)
        iicIsChanged = True
    End Sub

    Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As ItemInfo)
        MyBase.SetItem(index, GetNormalizedItemInfo(iicExtControl, item))
        iicIsChanged = True
    End Sub

#End Region

#Region "Public constructor"

    Public Sub New(ByVal ExtControl As ListControl, Optional ByVal NewItems As ItemInfo() = Nothing)
        MyBase.New()
        VerifyControlType(ExtControl, ControlVerificationFlags.MustBeEither)
        iicExtControl = ExtControl
        If NewItems IsNot Nothing AndAlso NewItems.Length > 0 Then
            ' On a freshly built collection Count is 0, so this Clear reaches ClearItems without
            ' setting IsChanged.
            MyBase.Clear()
            Me.AddRange(NewItems)
        End If
    End Sub

    Public Sub New(ByVal ExtControl As ListControl, ByVal ItemInfoCollection As ItemInfoCollection)
        ' The source entries are copied into an array and re-added here, so they are normalized
        ' against the new control.
        Me.New(ExtControl, ItemInfoCollection.ToArray)
    End Sub

#End Region

#Region "Public methods"

    Public Sub AddRange(ByVal NewItems As ItemInfo())
        ' A Nothing or empty array is ignored and leaves IsChanged untouched.
        If NewItems Is Nothing OrElse NewItems.Length <= 0 Then Exit Sub
        NewItems = GetNormalizedItemInfoList(iicExtControl, NewItems)
        For Each iiItemInfo As ItemInfo In NewItems
            MyBase.Add(iiItemInfo)
            iicIsChanged = True
        Next iiItemInfo
    End Sub

    Public Sub AddRange(ByVal ItemInfoCollection As ItemInfoCollection)
        Me.AddRange(ItemInfoCollection.ToArray)
    End Sub

#End Region

End Class
