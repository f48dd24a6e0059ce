Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.InteropServices
Imports System.Security.Permissions


Partial Public Class ExtComboBox
  Inherits ComboBox

#Region "Winform - Misc Declarations"

  ' Window style for a horizontal scroll bar
  Private Const WS_HSCROLL As Integer = &H100000

  ' Combo box message that sets the horizontal extent of the drop-down list
  Private Const CB_SETHORIZONTALEXTENT As Integer = 350

#End Region

#Region "Winform - API Declarations"

  Private Structure POINTSTRUCT
    Friend X As Integer
    Friend Y As Integer
  End Structure

  Private Structure RECT
    Friend Left As Integer
    Friend Top As Integer
    Friend Right As Integer
    Friend Bottom As Integer
  End Structure

  <DllImport("User32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
  Private Shared Function ScreenToClient(hWnd As IntPtr, ByRef lpPoint As POINTSTRUCT) As Boolean
  End Function

  <DllImport("User32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
  Private Shared Function ClientToScreen(hWnd As IntPtr, ByRef lpPoint As POINTSTRUCT) As Boolean
  End Function

  <DllImport("User32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
  Private Shared Function GetWindowRect(hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
  End Function

  <DllImport("User32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
  Private Shared Function GetClientRect(hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
  End Function

  <DllImport("User32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
  Private Shared Function SendMessage(hWnd As IntPtr, wMsg As Integer, wParam As Integer, lParam As Integer) As Integer
  End Function

  <DllImport("Comctl32.dll", SetLastError:=True)>
  Private Shared Function LBItemFromPt(hWnd As IntPtr, lpPoint As POINTSTRUCT, bAutoScroll As Boolean) As Integer
  End Function

#End Region

#Region "Winform - ExtComboBoxNativeWindow class (Subclass DropDown List )"

  ''' <summary>
  ''' Subclasses the drop-down list window of one ExtComboBox so that mouse messages on the open
  ''' list become the DropDownMouse events. It also stores the list, edit and button geometry in the
  ''' owning control.
  ''' </summary>
  Private Class ExtComboBoxNativeWindow
    Inherits NativeWindow
    Implements IDisposable

    <StructLayout(LayoutKind.Sequential)>
    Private Class COMBOBOXINFO
      Public cbSize As Integer
      Public rcItem As RECT
      Friend rcButton As RECT
      Public stateButton As Integer
      Public hwndCombo As IntPtr
      Public hwndItem As IntPtr
      Public hwndList As IntPtr

      Public Sub New()
        ' GetComboBoxInfo requires cbSize to hold the structure size before the call. The field
        ' order and sequential layout must match the native COMBOBOXINFO.
        cbSize = Marshal.SizeOf(GetType(COMBOBOXINFO))
      End Sub
    End Class

    ''' <summary>
    ''' Values are the MK_ key-state bits carried in the low word of wParam for mouse messages.
    ''' </summary>
    <Flags>
    Private Enum MouseButtonFlags
      Left = &H1
      Right = &H2
      Shift = &H4
      Ctrl = &H8
      Middle = &H10
      XButton1 = &H20
      XButton2 = &H40
      ButtonMask = Left Or Right Or Middle Or XButton1 Or XButton2
    End Enum

    Private Const WM_MOUSEMOVE As Integer = &H200
    Private Const WM_MOUSEWHEEL As Integer = &H20A

    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private Const WM_LBUTTONUP As Integer = &H202
    Private Const WM_RBUTTONDOWN As Integer = &H204
    Private Const WM_RBUTTONUP As Integer = &H205
    Private Const WM_MBUTTONDOWN As Integer = &H207
    Private Const WM_MBUTTONUP As Integer = &H208
    Private Const WM_XBUTTONDOWN As Integer = &H20B
    Private Const WM_XBUTTONUP As Integer = &H20C

    Private Const WM_DESTROY As Integer = &H2
    Private Const WM_NCDESTROY As Integer = &H82

    <DllImport("User32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function GetComboBoxInfo(hwndCombo As IntPtr, <[In](), Out(), MarshalAs(UnmanagedType.LPStruct)> pcbi As COMBOBOXINFO) As Boolean
    End Function

    Private ReadOnly ecbnwECB As ExtComboBox
    Private ecbnwDropDownClickCount As Integer = 0

    Private Sub SeparateValues(Param As Int32, ByRef LowValue As Int32, ByRef HighValue As Integer)
      ' Shifting left and then right keeps the sign of the low word. For example, &H0012FFF6 gives
      ' a low value of -10 and a high value of 18, so positions left of or above the list come out
      ' negative.
      LowValue = (Param << 16) >> 16
      HighValue = Param >> 16
    End Sub

    Private Function GetMouseButtons(ButtonInfo As Int32) As System.Windows.Forms.MouseButtons
      GetMouseButtons = MouseButtons.None
      ' The mask drops the Shift and Ctrl key bits. For example, &H9 (left button plus Ctrl) gives
      ' only MouseButtons.Left. On a button-up message the released button is no longer in the
      ' flags.
      Dim flags = CType(ButtonInfo And MouseButtonFlags.ButtonMask, MouseButtonFlags)
      If flags.HasFlag(MouseButtonFlags.Left) Then GetMouseButtons = GetMouseButtons Or Windows.Forms.MouseButtons.Left
      If flags.HasFlag(MouseButtonFlags.Right) Then GetMouseButtons = GetMouseButtons Or Windows.Forms.MouseButtons.Right
      If flags.HasFlag(MouseButtonFlags.Middle) Then GetMouseButtons = GetMouseButtons Or Windows.Forms.MouseButtons.Middle
      If flags.HasFlag(MouseButtonFlags.XButton1) Then GetMouseButtons = GetMouseButtons Or Windows.Forms.MouseButtons.XButton1
      If flags.HasFlag(MouseButtonFlags.XButton2) Then GetMouseButtons = GetMouseButtons Or Windows.Forms.MouseButtons.XButton2
    End Function

    Private Function GetMouseEventArgs(wParam As IntPtr, lParam As IntPtr) As MouseEventArgs
      Dim x As Int32, y As Int32, delta As Int32
      Dim keyflags As Int32
      Call SeparateValues(lParam.ToInt32, x, y)
      Call SeparateValues(wParam.ToInt32, keyflags, delta)
      ' Clicks carries the running count of button releases seen on this list. For WM_MOUSEWHEEL,
      ' Windows puts screen coordinates in lParam and the signed wheel delta in the high word of
      ' wParam (for example -120). The other mouse messages carry list client coordinates.
      Return New MouseEventArgs(GetMouseButtons(keyflags), ecbnwDropDownClickCount, x, y, delta)
    End Function

    Private Sub AssignHandleIfPossible()
      With ecbnwECB
        If .IsHandleCreated Then
          Dim cbi As New COMBOBOXINFO()
          GetComboBoxInfo(.Handle, cbi)
          ' A NativeWindow holds a single handle. If the combo box was recreated and the list has
          ' a new window, the old one must be released before the new one is assigned.
          If IsDropDownSubclassActive Then
            If Handle <> cbi.hwndList Then
              ReleaseHandle()
              AssignHandle(cbi.hwndList)
            End If
          Else
            AssignHandle(cbi.hwndList)
          End If
          ' The handles and button rectangle come from the same COMBOBOXINFO call. The rectangle
          ' is in combo box client coordinates, which is what the WM_PAINT override draws into.
          .ecbEditHandle = cbi.hwndItem
          .ecbDropDownHandle = cbi.hwndList
          ' Scrollbar and extent settings made before the handle existed are only stored.
          ' Reapplying them here sends them to the new window.
          .DropDownHorizontalScrollbar = .ecbHorizontalScrollbar
          With cbi.rcButton
            ecbnwECB.ecbButtonSize = New Size(.Right - .Left, .Bottom - .Top)
            ecbnwECB.ecbButtonRectangle = New Rectangle(New Point(.Left, .Top), ecbnwECB.ecbButtonSize)
          End With
          .DropDownHorizontalExtent = .ecbHorizontalExtent
        End If
      End With
    End Sub

    ''' <summary>
    ''' Resetting the button size to Size.Empty turns off custom button painting until a new handle
    ''' supplies the geometry.
    ''' </summary>
    Private Sub ReleaseHandleIfNecessary()
      If IsDropDownSubclassActive Then
        With ecbnwECB
          ReleaseHandle()
          .ecbEditHandle = IntPtr.Zero
          .ecbDropDownHandle = IntPtr.Zero
          .ecbButtonRectangle = Rectangle.Empty
          .ecbButtonSize = Size.Empty
        End With
      End If
    End Sub

    Private Sub HandleCreated(sender As Object, e As EventArgs)
      AssignHandleIfPossible()
    End Sub

    Private Sub HandleDestroyed(sender As Object, e As EventArgs)
      ReleaseHandleIfNecessary()
    End Sub

    Friend Sub New(ecb As ExtComboBox)
      ecbnwECB = ecb
      AssignHandleIfPossible()
      With ecbnwECB
        ' Removing first keeps the handlers from being attached twice to the same control.
        RemoveHandler .HandleCreated, AddressOf HandleCreated
        AddHandler .HandleCreated, AddressOf HandleCreated
        ' Mono has no list window while the list is closed and makes a new one at each drop-down.
        RemoveHandler .DropDown, AddressOf HandleCreated
        AddHandler .DropDown, AddressOf HandleCreated
        RemoveHandler .HandleDestroyed, AddressOf HandleDestroyed
        AddHandler .HandleDestroyed, AddressOf HandleDestroyed
      End With
    End Sub

    ''' <summary>
    ''' True only while a list window handle is assigned. The public drop-down helpers return empty
    ''' results otherwise.
    ''' </summary>
    Friend ReadOnly Property IsDropDownSubclassActive As Boolean
      Get
        Return Handle <> IntPtr.Zero
      End Get
    End Property

    Friend Sub Dispose() Implements IDisposable.Dispose
      Call Me.Finalize()
      Call GC.SuppressFinalize(Me) ' no need to call the finalizer
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
      With ecbnwECB
        Try
          ' Only messages for the list window recorded at subclass time are raised as events.
          ' Anything else passes straight to the base procedure.
          If m.HWnd = .ecbDropDownHandle Then
            Select Case m.Msg
              Case WM_MOUSEMOVE
                Dim args = GetMouseEventArgs(m.WParam, m.LParam)
                Call .OnDropDownMouseMove(args)
              Case WM_LBUTTONDOWN, WM_RBUTTONDOWN, WM_MBUTTONDOWN, WM_XBUTTONDOWN
                Dim args = GetMouseEventArgs(m.WParam, m.LParam)
                Call .OnDropDownMouseDown(args)
              Case WM_LBUTTONUP, WM_RBUTTONUP, WM_MBUTTONUP, WM_XBUTTONUP
                ' Counted before the arguments are built, so the first release reports 1.
                ecbnwDropDownClickCount += 1
                Dim args = GetMouseEventArgs(m.WParam, m.LParam)
                Call .OnDropDownMouseUp(args)
              Case WM_MOUSEWHEEL
                Dim args = GetMouseEventArgs(m.WParam, m.LParam)
                Call .OnDropDownMouseWheel(args)
              Case WM_DESTROY, WM_NCDESTROY
                ' Dropping the subclass here clears the stored handles, so later calls see no open
                ' list instead of a stale window.
                ReleaseHandleIfNecessary()
            End Select
          End If
        Finally
          ' Runs in Finally so the list always gets its normal processing, even when an event
          ' handler throws. Without it, the open list would stop responding.
          MyBase.WndProc(m)
        End Try
      End With
    End Sub

  End Class

#End Region

#Region "Winform - Overrides"


  Protected Overrides ReadOnly Property CreateParams() As CreateParams
    Get
      Dim sp As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
      Call sp.Demand()
      Dim cp As CreateParams = MyBase.CreateParams
      ' The list only gets a horizontal scroll bar when the combo box is created with WS_HSCROLL.
      ' CB_SETHORIZONTALEXTENT then sets how far it scrolls.
      cp.Style = cp.Style Or WS_HSCROLL
      Return cp
    End Get
  End Property

  Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
    Call MeasureEntry(e)
    ' MeasureEntry runs before this check and makes the same bounds test itself. The base handler
    ' is only raised for real entries.
    If e.Index < 0 OrElse e.Index >= Items.Count Then Exit Sub ' In design mode we can call MeasureItem even though not in list
    Call MyBase.OnMeasureItem(e)
  End Sub

  Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
    e.Graphics.PageUnit = GraphicsUnit.Pixel
    Dim objItems As ObjectCollection = Items
    If e.Index < 0 OrElse e.Index >= objItems.Count Then Exit Sub ' In design mode we can call OnDrawItem even though not in list
    Dim sf As New StringFormat(StringFormatFlags.NoWrap)
    ' With formatting on, OnFormat fills DisplayString. With it off, the text is the item's
    ' ToString.
    If Not FormattingEnabled Then objItems(e.Index).DisplayString = objItems(e.Index).ToString
    Call ExtSupportModule.DrawImageAndText(e, objItems(e.Index), GetTextOffset(), ecbImageSize, ecbImagePadding, sf, ecbDisplayMode, ecbHighlightTextBrush, ecbHighlightBackgroundBrush, DesignMode)
    sf.Dispose()
    Call MyBase.OnDrawItem(e)
  End Sub

  Protected Overrides Sub OnFormat(ByVal e As System.Windows.Forms.ListControlConvertEventArgs)
    Dim item As ItemInfo = CType(e.ListItem, ItemInfo)
    ' Handlers receive the item text as Value and the item's Value as ListItem. The result they
    ' produce is kept in DisplayString for drawing. Every list entry must be an ItemInfo, or the
    ' cast above throws.
    Dim ce As New ListControlConvertEventArgs(item.ToString, e.DesiredType, item.Value)
    MyBase.OnFormat(ce)
    item.DisplayString = ce.Value.ToString
    e.Value = item.DisplayString
  End Sub

  Protected Overrides Sub OnDisplayMemberChanged(ByVal e As System.EventArgs)
    ' These flags are set while the control rebinds or resorts its own list. They keep the
    ' intermediate changes from raising events to user code.
    If Not ecbSettingSelectedValue AndAlso Not ecbSettingDisplayMember Then Call MyBase.OnDisplayMemberChanged(e)
  End Sub

  Protected Overrides Sub OnDataSourceChanged(ByVal e As System.EventArgs)
    If Not ecbSettingSelectedValue AndAlso Not ecbSettingDisplayMember Then Call MyBase.OnDataSourceChanged(e)
  End Sub

  Protected Overrides Sub OnSelectedValueChanged(ByVal e As System.EventArgs)
    If Not ecbSettingSelectedValue AndAlso Not ecbSettingDisplayMember Then Call MyBase.OnSelectedValueChanged(e)
  End Sub

  Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
    If Not ecbSettingSelectedValue AndAlso Not ecbSettingDisplayMember Then Call MyBase.OnSelectedIndexChanged(e)
  End Sub

  Protected Overrides Sub OnSelectedItemChanged(ByVal e As System.EventArgs)
    If Not ecbSettingSelectedValue AndAlso Not ecbSettingDisplayMember Then Call MyBase.OnSelectedItemChanged(e)
  End Sub

  Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
    Call MyBase.OnSizeChanged(e)
    Call Me.CheckForNewItemHeight()
  End Sub

  Protected Overrides Sub WndProc(ByRef m As Message)
    Call MyBase.WndProc(m)
    ' Runs after base painting so the custom bitmap lands on top of the system button.
    If m.Msg = 15 Then ' WM_PAINT=     &HF
      ' A size of Size.Empty means no button geometry is known yet. Simple style has no button to
      ' cover.
      If ecbButtonSize <> Size.Empty AndAlso ecbCustomButton IsNot Nothing AndAlso ecbDrawCustomButton AndAlso DropDownStyle <> ComboBoxStyle.Simple Then
        ' The bitmap is scaled to the button size on every paint, so any image size is accepted.
        Dim bmB As New Bitmap(ecbCustomButton, Me.ecbButtonSize) ' necessary to scale image
        Dim g As Graphics = Graphics.FromHwnd(m.HWnd)
        Call g.DrawImage(bmB, Me.ecbButtonRectangle)
        g.Dispose()
        bmB.Dispose()
      End If
    End If
  End Sub

  Protected Overridable Sub OnDropDownMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
    RaiseEvent DropDownMouseMove(Me, e)
  End Sub

  Protected Overridable Sub OnDropDownMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
    RaiseEvent DropDownMouseDown(Me, e)
  End Sub

  Protected Overridable Sub OnDropDownMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
    RaiseEvent DropDownMouseUp(Me, e)
  End Sub

  Protected Overridable Sub OnDropDownMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
    RaiseEvent DropDownMouseWheel(Me, e)
  End Sub

#End Region


#Region "Winform Events"

  Public Event DropDownMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
  Public Event DropDownMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
  Public Event DropDownMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
  Public Event DropDownMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

#End Region


#Region "Winform - New"


  ''' <summary>
  ''' New and set owner-draw mode and item height.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New()
    Call MyBase.New()
    ecbObjectCollection = New ObjectCollection(Me)
    ecbInitialListItems = New ItemInfoCollection(Me)
    ecbDisplayMode = DisplayMode.ShowImageAndText
    ' Owner drawing is required for per-item images, fonts and colours. The constructor always
    ' starts in fixed-height mode.
    MyBase.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
    ecbDefaultImage = Nothing
    ' Recorded so CheckForNewItemHeight can detect a later change of the base item height.
    ecbItemHeight = MyBase.ItemHeight         ' 13
    Call SetImageInfo(Me.ecbItemHeight, Me.ecbImageSize, Me.ecbImagePadding)
    ecbDropDownEventSubclasser = New ExtComboBoxNativeWindow(Me)
  End Sub


#End Region

#Region "Winform - Public Property"

  ''' <summary>
  ''' Handle to drop-down list portion of combo box (zero if not yet created).
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Handle to drop-down list of combo box."),
  Browsable(False)>
  Public ReadOnly Property DropDownHandle As IntPtr
    Get
      Return ecbDropDownHandle
    End Get
  End Property

  ''' <summary>
  ''' Handle to edit portion of combo box (zero if not yet created).
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Handle to edit portion of combo box."),
  Browsable(False)>
  Public ReadOnly Property EditHandle As IntPtr
    Get
      Return ecbEditHandle
    End Get
  End Property

#End Region

#Region "Winform - Private Data Members"


  Private ecbDataSource As Object = Nothing

  ReadOnly ecbObjectCollection As ObjectCollection

  Private ecbDefaultImage As Image

  Private ecbImageSize As Size

  Private ecbImagePadding As Padding

  Private ecbItemHeight As Integer

  Private ecbAlignText As Boolean = True

  ' Drop-Down Properties
  Private ecbHorizontalScrollbar As Boolean = False
  ''' <summary>
  ''' -1 means automatic. The extent is then the widest measured entry.
  ''' </summary>
  Private ecbHorizontalExtent As Integer = -1

  ' Display Properties
  Private ecbDisplayMode As DisplayMode
  ''' <summary>
  ''' The system highlight brushes are SolidBrush instances, so the cast holds. The getters read
  ''' their Color.
  ''' </summary>
  Private ecbHighlightTextBrush As SolidBrush = CType(SystemBrushes.HighlightText, SolidBrush)
  Private ecbHighlightBackgroundBrush As SolidBrush = CType(SystemBrushes.Highlight, SolidBrush)

  ' Value and Display Members
  Private ecbDisplayMember As String = ""
  Private ecbValueMember As String = ""
  Private ecbSettingDisplayMember As Boolean = False
  Private ecbSettingSelectedValue As Boolean = False

  ReadOnly ecbDropDownEventSubclasser As ExtComboBoxNativeWindow
  Private ecbEditHandle As IntPtr = IntPtr.Zero
  Private ecbDropDownHandle As IntPtr = IntPtr.Zero

  Private ecbButtonRectangle As Rectangle = Rectangle.Empty
  Private ecbButtonSize As Size = Size.Empty
  Private ecbCustomButton As Bitmap = Nothing
  Private ecbDrawCustomButton As Boolean = True

  Private ecbInitialListItems As New ItemInfoCollection(Me)

#End Region

#Region "Winform - Public Overridable Property"

  ''' <summary>
  '''Indicates the property to display for the items in this control. 
  '''This member shadows ComboBox.DisplayMember.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Indicates the property to display for the items in this control."),
  Category("Data"),
  TypeConverter("System.Windows.Forms.Design.DataMemberFieldConverter, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")>
  Public Shadows Property DisplayMember As String
    Get
      Return ecbDisplayMember
    End Get
    Set(ByVal value As String)
      Dim previousDisplayMember As String = ecbDisplayMember
      ecbDisplayMember = GetNewDisplayMember(Me, value)
      ' On a change, each item's cached text is dropped, to be worked out again from the new member,
      ' before any re-sort below.
      If value <> previousDisplayMember Then
        For Each Info As ItemInfo In Me.Items.ToArray()
          Info.DisplayString = Nothing
        Next
      End If
      ' The control is bound when ecbDataSource is set. It must be unbound and rebound so the base
      ' control re-reads the display text.
      Dim hadDataSource As Boolean = ecbDataSource IsNot Nothing
      Try
        ' Only when the list has items and the DisplayMember is changing
        If Me.Items.Count > 0 Then
          If ecbDisplayMember <> previousDisplayMember Then
            ' Suppresses change events while the list is rebuilt below.
            ecbSettingDisplayMember = True
            ' If DataSource is set, then reset the data source..
            Dim previousItem As Object = Me.SelectedItem
            Dim objItems As ObjectCollection = Me.Items
            If hadDataSource Then
              MyBase.DataSource = Nothing
            End If
            ' Toggling Sorted off and on makes the base control sort again by the new display
            ' text.
            If MyBase.Sorted Then
              MyBase.Sorted = False
              MyBase.Sorted = True ' force re-sort
            End If
            If hadDataSource Then
              ' Rebinding to a fresh ItemInfo array (same BindingContext) forces the base control
              ' to re-read its entries and reset SelectedItem.
              MyBase.DataSource = objItems.ToArray() ' reset datasource (with same BindingContext) to force control to re-read ListItems and reset SelectedItem
            End If
            ecbSettingDisplayMember = False
            ' Reset the old selected item..
            If previousItem IsNot Nothing Then
              Me.SelectedItem = previousItem
            End If
          End If
        End If
      Finally
        ' If rebinding did not complete, the base source is Nothing. Clearing ecbDataSource then
        ' keeps DataSource consistent with the base state.
        If MyBase.DataSource Is Nothing AndAlso hadDataSource Then
          ecbDataSource = Nothing
        End If
        ecbSettingDisplayMember = False
        ' The stored member becomes the raw value given. The normalized one from
        ' GetNewDisplayMember is used only during the rebind.
        ecbDisplayMember = value
        ' Raised only on a real change, and after the suppression flag is cleared, so handlers
        ' always see it. The list is redrawn first.
        If ecbDisplayMember <> previousDisplayMember Then
          Me.Invalidate()
          OnDisplayMemberChanged(New EventArgs()) ' Per MSDN Info
        End If
      End Try
    End Set
  End Property

  ''' <summary>
  '''Indicates the property used as value for the items in the control. The text displayed in the control comes from the property pointed by the DisplayMember property, the selected value is defined by ValueMember, to get the selected value call SelectedValue. This member shadows ComboBox.ValueMember.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Indicates the property to use as the actual value for the items in the control."),
  Category("Data")>
  Public Shadows Property ValueMember As String
    Get
      Return ecbValueMember
    End Get
    Set(ByVal value As String)
      ' Only the shadowed member is stored. The base ValueMember is never set, and
      ' GetSelectedValue supplies the value.
      If value <> ecbValueMember Then
        ecbValueMember = value
        Call Me.OnValueMemberChanged(New EventArgs())
        OnSelectedValueChanged(New EventArgs())
      End If
    End Set
  End Property

  ''' <summary>
  '''Indicates the value of the member property specified by the selected item. Similarly to SelectedItem it points to the selected item, but returns another information. This member shadows ComboBox.SelectedValue.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Value of selected item."),
  Category("Data"),
  Browsable(False)>
  Public Overloads Property SelectedValue As Object
    Get
      Dim objItems As ObjectCollection = Items
      If objItems.Count = 0 OrElse MyBase.SelectedIndex = -1 Then
        Return Nothing
      Else
        Return GetSelectedValue(objItems(MyBase.SelectedIndex))
      End If
    End Get
    Set(ByVal value As Object)
      Dim objItems As ObjectCollection = Me.Items
      ' The setter acts only when the list has entries. Otherwise it does nothing.
      If objItems.Count > 0 Then
        If value IsNot Nothing AndAlso MyBase.SelectedIndex <> -1 AndAlso value.Equals(GetSelectedValue(objItems(MyBase.SelectedIndex))) Then Exit Property
        ' Nothing clears the selection only when formatting is enabled.
        If value Is Nothing AndAlso FormattingEnabled Then 'Let ExtListBox take care 
          MyBase.SelectedIndex = -1
        ElseIf value IsNot Nothing Then
          ' Linear search with Equals; the first matching entry wins. If no entry matches, the
          ' selection is cleared.
          For idx As Integer = 0 To objItems.Count - 1
            If value.Equals(GetSelectedValue(objItems(idx))) Then
              MyBase.SelectedIndex = idx
              Exit Property
            End If
          Next idx
          MyBase.SelectedIndex = -1
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Data source of the combo box; setting it adds the given items to the combo box.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks>
  ''' Setting this property calls SetDataSource without images, fonts, or colors.
  ''' </remarks>
  <Description("Indicates the list this control will use to get its items."),
  Category("Data"),
  Bindable(True)>
  Public Shadows Property DataSource As Object
    Get
      Return ecbDataSource
    End Get
    Set(ByVal value As Object)
      SetDataSource(value)
    End Set
  End Property

  ''' <summary>
  '''Access to the binding context of the combo box. Ignored in this version.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Binding context (ignored in this version)."),
  Category("Data"),
  Browsable(False)>
  Public Shadows ReadOnly Property BindingContext As Boolean
    Get
      Return False
    End Get
  End Property


  ''' <summary>
  '''Access to the collection of data bindings for this combo box. Ignored in this version.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Data bindings (ignored in this version)."),
  Category("Data"),
  Browsable(False)>
  Public Shadows ReadOnly Property DataBindings() As Boolean
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  '''The initial collection of items in the combo box, as edited in the designer.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("The items in the combo box."),
  Category("Data"),
  DisplayName("Items"),
  EditorBrowsable(EditorBrowsableState.Never),
  Browsable(True),
  Editor(GetType(ExtListEditor), GetType(UITypeEditor))>
  Public Property InitialListItems As ItemInfoCollection
    Get
      Return ecbInitialListItems
    End Get
    Set(ByVal value As ItemInfoCollection)
      Dim objItems As ObjectCollection = Items
      ' At run time the designer collection can replace only an empty list.
      If objItems.Count > 0 AndAlso (Not Me.DesignMode()) Then Throw New MemberAccessException("Property is read-only at run-time when list is populated!")
      If value IsNot Nothing Then
        ecbInitialListItems = New ItemInfoCollection(Me, value)
      Else
        ecbInitialListItems = New ItemInfoCollection(Me)
      End If
      ' In the designer the list is refilled only when the collection changed. At run time it is
      ' always replaced.
      If ecbInitialListItems.IsChanged OrElse (Not Me.DesignMode()) Then
        objItems.Clear()
        objItems.AddRange(ecbInitialListItems.ToArray())
      End If
    End Set
  End Property

  ''' <summary>
  ''' The collection of items in the ExtComboBox. This member shadows ComboBox.Items.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ''' <remarks>Also, control array no longer supported (use New method to add items).</remarks>
  <Description("The items in the combo box."),
  Category("Data"),
  Bindable(True),
  Browsable(False),
  ListBindable(False)>
  Public Shadows ReadOnly Property Items As ExtComboBox.ObjectCollection
    Get
      Return ecbObjectCollection
    End Get
  End Property

  ''' <summary>
  ''' Item selected in list portion of combo box (or Nothing)
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Item selected in list and its graphical data."),
  Category("Data"),
  Bindable(True),
  Browsable(False)>
  Public Property SelectedItemInfo As ItemInfo
    Get
      Dim objItems As ObjectCollection = Items
      If objItems.Count = 0 Then Return Nothing
      Dim idx As Integer = MyBase.SelectedIndex
      Return If(idx = -1, Nothing, objItems(idx))
    End Get
    Set(ByVal value As ItemInfo)
      ' Selects the entry holding this ItemInfo. Nothing or an entry not in the list leaves the
      ' selection unchanged.
      If value Is Nothing Then Exit Property
      Dim idx As Integer = MyBase.Items.IndexOf(value)
      If idx > -1 Then MyBase.SelectedIndex = idx
    End Set
  End Property

  ''' <summary>
  '''Gets the currently selected item in the ExtComboBox. This member shadows ComboBox.SelectedItem.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Item selected in list."),
  Category("Data"),
  Bindable(True),
  Browsable(False)>
  Public Shadows Property SelectedItem As Object
    Get
      Dim objItems As ObjectCollection = Items
      If objItems.Count = 0 Then Return Nothing
      Dim idx As Integer = MyBase.SelectedIndex
      Return If(idx = -1, Nothing, objItems.Item(idx))
    End Get
    Set(ByVal value As Object)
      Dim objItems As ObjectCollection = Items
      If objItems.Count = 0 OrElse value Is Nothing Then Exit Property
      ' IndexOf compares entry values, so pass the value, not its ItemInfo. Nothing or an unknown
      ' value leaves the selection unchanged.
      Dim idx As Integer = objItems.IndexOf(value)
      If idx > -1 Then MyBase.SelectedIndex = idx
    End Set
  End Property

  ''' <summary>
  ''' Indicates whether items in list of combo box are sorted (resets data source if necessary)
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Specifies whether items in the list portion of the combo box are sorted."),
  Category("Behavior")>
  Public Shadows Property Sorted As Boolean
    Get
      Return MyBase.Sorted
    End Get
    Set(ByVal value As Boolean)
      If ecbDataSource IsNot Nothing Then
        Try
          ' Resorting through rebinding changes the selected value. The flag keeps those changes
          ' from raising events.
          ecbSettingSelectedValue = True ' Setting Sorted Modifies Selected Value 
          Dim objItems As ObjectCollection = Items
          MyBase.DataSource = Nothing
          MyBase.Sorted = value           ' Let combo box sort items
          ' Rebinding to the sorted ItemInfo array keeps the sort while DataSource still reports
          ' the original source.
          MyBase.DataSource = objItems.ToArray() 'reset (with same BindingContext)
        Finally
          If MyBase.DataSource Is Nothing AndAlso ecbDataSource IsNot Nothing Then ' reset if necessary
            ecbDataSource = Nothing
          End If
          ecbSettingSelectedValue = False
        End Try
      Else ' Not Bound
        MyBase.Sorted = value
      End If
    End Set
  End Property

  ''' <summary>
  '''Whether to use a fixed or variable height for  ExtComboBox items (buggy in base class).
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ''' <remarks>This member shadows ComboBox.DrawMode.</remarks>
  <Description("Whether to use fixed or variable item height."),
  Category("Behavior")>
  Public Shadows Property DrawMode As DrawMode
    Get
      Return CType(MyBase.DrawMode, DrawMode)
    End Get
    Set(ByVal value As DrawMode)
      ' Beware mangled drawing when changing mode
      Select Case value
        Case DrawMode.UseFixedHeight, DrawMode.UseVariableHeight
          ' The cast keeps the numeric value, so each accepted mode maps to the Windows Forms
          ' DrawMode with the same number.
          MyBase.DrawMode = CType(value, System.Windows.Forms.DrawMode)
        Case Else
          Throw New ArgumentOutOfRangeException("Invalid drawing mode!")
      End Select
    End Set
  End Property


  ''' <summary>
  ''' Choose from text, image, or image and text.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Display text, images, or both in list."),
  Category("Behavior")>
  Public Property DisplayMode As DisplayMode
    Get
      Return ecbDisplayMode
    End Get
    Set(ByVal value As DisplayMode)
      ' Bits outside ShowImageAndText are dropped.
      ecbDisplayMode = value And DisplayMode.ShowImageAndText
    End Set
  End Property

  ''' <summary>
  '''Gets or sets the height of an item in the ExtComboBox.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("The height, in pixels, of items in the combo box."),
  Category("Behavior")>
  Public Shadows Property ItemHeight As Integer
    Get
      Return MyBase.ItemHeight
    End Get
    Set(ByVal value As Integer)
      ' The range is 0 to 255 inclusive. Out-of-range values throw before the base control is
      ' touched.
      If value < 0 OrElse value > MaxItemHeight Then Throw New ArgumentOutOfRangeException("ItemHeight must be from 0 to " & MaxItemHeight.ToString & "!")
      MyBase.ItemHeight = value
      Call Me.CheckForNewItemHeight()
    End Set
  End Property

  ''' <summary>
  ''' Whether to horizontally align the text (items must all be left aligned, by default)
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Specifies whether to horizontally align text."),
  Category("Behavior")>
  Public Property AlignText As Boolean
    Get
      Return ecbAlignText
    End Get
    Set(ByVal value As Boolean)
      ecbAlignText = value
    End Set
  End Property


  ''' <summary>
  ''' Whether combo box drop-down has a horizontal scrollbar, (Windows style property).
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Indicates whether an combo box will display a horizontal scroll bar for items beyond the right edge of the combo box's drop-down list."),
  Category("Behavior")>
  Public Property DropDownHorizontalScrollbar As Boolean
    Get
      Return ecbHorizontalScrollbar
    End Get
    Set(ByVal value As Boolean)
      ecbHorizontalScrollbar = value
      If Me.IsHandleCreated Then Me.DropDownHorizontalExtent = ecbHorizontalExtent ' This will set or reset horizontal scrollbar
    End Set
  End Property

  ''' <summary>
  ''' Width, in pixels, by which combo box drop-down list can be scrolled horizontally (if scrollbar is set on).
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("The width, in pixels, by which the combo box's drop-down list can be scrolled horizontally. Only valid if DropDownHorizontalScrollbar is True."),
  Category("Behavior"),
  Browsable(True)>
  Public Property DropDownHorizontalExtent As Integer
    Get
      Return ecbHorizontalExtent
    End Get
    Set(ByVal value As Integer)
      ' Any value below -1 is stored as -1, which selects automatic width.
      If value < -1 Then ' code treats this as the way to switch back to automatic
        ecbHorizontalExtent = -1
      Else ' any legal value will suffice
        ecbHorizontalExtent = value
      End If
      ' Without a handle the value is only stored. AssignHandleIfPossible applies it when the
      ' handle is created. Without the scrollbar the list's extent is cleared.
      If ecbHorizontalScrollbar AndAlso Me.IsHandleCreated Then
        Dim m As Integer = 0
        ' The test uses the given value; after clamping, -1 and anything lower both take the
        ' automatic branch.
        If value > -1 Then ' manual (given)
          m = value
        Else ' automatic (max width) 
          ' Example: entries measuring 80, 142 and 95 pixels wide give an extent of 142.
          For idx As Integer = 0 To Items.Count - 1
            Dim e As New MeasureItemEventArgs(Me.CreateGraphics(), idx)
            Call Me.MeasureEntry(e)
            If e.ItemWidth > m Then m = e.ItemWidth
            e.Graphics.Dispose()
          Next idx
        End If
        ' The message goes to the combo box window, which passes the extent on to its list.
        SendMessage(Me.Handle, CB_SETHORIZONTALEXTENT, m, 0)
        Refresh() ' not sure this is always necessary
      ElseIf Me.IsHandleCreated Then
        SendMessage(Me.Handle, CB_SETHORIZONTALEXTENT, 0, 0)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Dimensions of the images shown in the combo list (by default, same as item height).
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Dimensions of images in list of items."),
  Category("Appearance")>
  Public Property ImageSize As Size
    Get
      Return ecbImageSize
    End Get
    Set(ByVal value As Size)
      If value.Width < 0 OrElse value.Height < 0 Then Throw New ArgumentException("Invalid image size!")
      ecbImageSize = value
    End Set
  End Property

  ''' <summary>
  '''Padding to use around images (by default, 1 pixel on each size)
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Padding for images in list of items."),
  Category("Appearance")>
  Public Property ImagePadding As Padding
    Get
      Return ecbImagePadding
    End Get
    Set(ByVal value As Padding)
      ecbImagePadding = value
    End Set
  End Property

  ''' <summary>
  ''' Image used for drop-down list items for which no specific image is defined (empty by default).
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Image to display for list items for which no image is specified."),
  Category("Appearance")>
  Public Property DefaultImage As Image
    Get
      Return ecbDefaultImage
    End Get
    Set(ByVal value As Image)
      ' A copy is stored, so later changes to the caller's image do not show in the list.
      ecbDefaultImage = GetCopyOfImage(value)
    End Set
  End Property


  ''' <summary>
  '''The foreground color of the selected text (defaults to SystemBrushes.HighlightText).
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Color for list-item text when highlighted."),
  Category("Appearance")>
  Public Property HighlightTextColor As Color
    Get
      Return ecbHighlightTextBrush.Color
    End Get
    Set(ByVal value As Color)
      ecbHighlightTextBrush = New SolidBrush(value)
    End Set
  End Property

  ''' <summary>
  ''' The background color of the selected text (defaults to SystemBrushes.Highlight).
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Color for list-item background when highlighted."),
  Category("Appearance")>
  Public Property HighlightBackColor As Color
    Get
      Return ecbHighlightBackgroundBrush.Color
    End Get
    Set(ByVal value As Color)
      ecbHighlightBackgroundBrush = New SolidBrush(value)
    End Set
  End Property

  ''' <summary>
  '''Get the default (hidden) system bitmap for drop-down button.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Gets current default bitmap for drop-down button"),
  Category("Appearance"),
  Browsable(False)>
  Public ReadOnly Property DefaultDropDownButton As Bitmap
    Get
      Return GetDefaultDropDownButton()
    End Get
  End Property

  ''' <summary>
  '''Set custom drop-down button.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Description("Custom Bitmap to use for drop-down button (Nothing to use default button)"),
  Category("Appearance")>
  Public Property CustomDropDownButton As Bitmap
    Get
      Return ecbCustomButton
    End Get
    Set(value As Bitmap)
      ecbCustomButton = value
      Refresh()
    End Set
  End Property


#End Region

#Region "Winform - Public Overridable"


  ''' <summary>
  ''' Refreshes ExtComboBox and re-draws all list items if handle has been created.
  ''' </summary>
  ''' <remarks></remarks>
  Public Overrides Sub Refresh()
    ' Refreshing without a handle would create one. This keeps property setters from forcing early
    ' handle creation.
    If Me.IsHandleCreated Then ' BUG WORKAROUND
      MyBase.Refresh()
    End If
  End Sub


  ''' <summary>
  ''' Sets the data source, image list, font list, and color lists for this combo box.
  ''' </summary>
  ''' <param name="DataSource"></param>
  ''' <param name="Images"></param>
  ''' <param name="Fonts"></param>
  ''' <param name="Colors"></param>
  ''' <param name="BackColors"></param>
  ''' <remarks></remarks>
  Public Sub SetDataSource(ByVal DataSource As Object, Optional ByVal Images As Object = Nothing, Optional ByVal Fonts As Object = Nothing, Optional ByVal Colors As Object = Nothing, Optional ByVal BackColors As Object = Nothing)
    ' Passing Nothing unbinds and clears DisplayMember directly, without raising
    ' DisplayMemberChanged.
    If DataSource Is Nothing Then
      MyBase.DataSource = Nothing
      ecbDisplayMember = ""
    Else
      Dim ds As IList = ExtSupportModule.GetDataSourceList(DataSource)
      ' An empty source gives a zero-length array, since the upper bound is -1.
      Dim objects(ds.Count - 1) As Object
      For idx As Integer = 0 To ds.Count - 1
        objects(idx) = ds(idx)
      Next idx
      Dim items() As ItemInfo = ExtSupportModule.GetNormalizedItemInfoList(Me, objects, Images, Fonts, Colors, BackColors)
      ' The base control is bound to normalized ItemInfo entries, never to the source itself. The
      ' getter returns the source object stored below.
      MyBase.DataSource = items
    End If
    ecbDataSource = DataSource
  End Sub


  ''' <summary>
  ''' Get string in combo box for a particular object.
  ''' </summary>
  ''' <param name="item">Object for which string is returned.</param>
  ''' <returns>String corresponding to object.</returns>
  ''' <remarks></remarks>
  Public Shadows Function GetItemText(ByVal item As Object) As String
    ' The item must be the value of an entry in the list. The lookup is by value through IndexOf.
    Return Items(Items.IndexOf(item)).DisplayString
  End Function


  ''' <summary>
  '''Find the first item that contains the given string starting after the given index and searching downward (default -1).
  ''' </summary>
  ''' <param name="s">Given string</param>
  ''' <param name="index">Starting point for search</param>
  ''' <returns>If index is 0, then found string can start after character 0</returns>
  ''' <remarks>
  ''' Value of -1 means entire list; value of 8 means that if found string
  ''' starts at character 8 in a list item, it cannot be that item.
  ''' </remarks>
  Public Shadows Function FindString(ByVal s As String, Optional ByVal index As Integer = -1) As Integer
    ' An index on the last item is passed as -1, which searches the whole list from the top.
    If index = Items.Count - 1 Then Return MyBase.FindString(s, -1)
    Return MyBase.FindString(s, index)
  End Function


  ''' <summary>
  ''' Find the first item that matches exactly the given string starting after the given index and searching downward.
  ''' </summary>
  ''' <param name="s">Given string</param>
  ''' <param name="index">Starting point for search.</param>
  ''' <returns>If index is 0, then found string can start after character 0</returns>
  ''' <remarks>
  ''' Value of -1 means entire list; value of 8 means that if found string
  ''' starts at character 8 in a list item, it cannot be that item.
  ''' </remarks>
  Public Shadows Function FindStringExact(ByVal s As String, Optional ByVal index As Integer = -1) As Integer
    If index = Items.Count - 1 Then Return MyBase.FindStringExact(s, -1)
    Return MyBase.FindStringExact(s, index)
  End Function


  ''' <summary>
  '''Finds the item whose starting characters are the same as those in s, if any, 
  ''' in Standard search mode (ignores Exact flag).
  ''' </summary>
  ''' <param name="s">Given string (character sequence).</param>
  ''' <param name="Exact">True if looking for first exact match, false if looking for closest match.</param>
  ''' <returns>Negative real value if no match: ~index where index is place to insert search string, zero/positive value if match.</returns>
  ''' <remarks>
  ''' ECombo list is sorted in case-sensitive order according to the Visual Basic compare
  ''' string function for greater than/greater than or equal to operators. If Exact is false then it will
  ''' find the first item that is greater than or equal to the given search string (if it exists), otherwise,
  ''' it will search for the first exact match (again, if it exists). If s is Nothing or empty string "" and Exact is true
  ''' it will always return -1; if Exact is false, always returns 0.</remarks>
  Public Function FindStringBinarySearch(ByVal s As String, Optional ByVal Exact As Boolean = True) As Integer
    ' The list must be sorted in the order CompareEntryToSearchString uses, or the halving below
    ' can miss entries.
    Dim ExtComboBoxObjects = Items
    Dim idxBottom As Integer = 0
    Dim idxTop As Integer = ExtComboBoxObjects.Count - 1
    Dim idxCurrent As Integer, resLastCompare As Integer, hint As Integer
    If ExtComboBoxObjects.Count = 0 Then
      Return -1 ' always -1 for empty list
    ElseIf Exact Then
      hint = -1
    Else
      ' Hint -1 asks for an exact match. Otherwise the hint is the search length, so entries are
      ' compared by prefix.
      hint = If(String.IsNullOrEmpty(s), 0, s.Length)
    End If
    ' When no entry matches, the result is the bitwise complement of the insertion point. Example:
    ' for "b", "d", "f" and "c", the search ends after "b" and returns -2 (insertion at 1). An
    ' empty list returns -1, which is insertion at 0.
    While idxBottom <= idxTop
      idxCurrent = (idxBottom + idxTop) \ 2
      resLastCompare = CompareEntryToSearchString(ExtComboBoxObjects(idxCurrent), s, hint)
      Select Case resLastCompare
        Case 0 ' match
          ' Equal entries sit next to each other in sorted order, so walking back finds the first
          ' one. This costs one compare per duplicate.
          While idxCurrent > 0        ' This code ensures that
            If CompareEntryToSearchString(ExtComboBoxObjects(idxCurrent - 1), s, hint) <> 0 Then
              Exit While      ' we find first match rather
            Else                ' than just first located
              idxCurrent -= 1
            End If
          End While
          Return idxCurrent
        Case -1
          idxBottom = idxCurrent + 1
        Case 1
          idxTop = idxCurrent - 1
      End Select
    End While
    ' Not found in this case
    Return If(resLastCompare > 0, (idxCurrent Xor -1), (idxCurrent + 1) Xor -1)
  End Function

  ''' <summary>
  ''' Returns index of list item or -1 if none.
  ''' </summary>
  ''' <param name="p">Given point.</param>
  ''' <param name="AutoScroll"></param>
  ''' <returns>Index of nearest list item or -1 if drop down not open.</returns>
  ''' <remarks></remarks>
  Public Function IndexFromDropDownPoint(ByVal p As Point, Optional ByVal AutoScroll As Boolean = True) As Integer
    If IsDropDownSubclassPresent() Then
      Dim ips As POINTSTRUCT = GetPointStruct(p)
      ' LBItemFromPt takes screen coordinates, so the list client point is converted first.
      ExtComboBox.ClientToScreen(ecbDropDownHandle, ips)
      ' Returns -1 when the point is on no item. With AutoScroll, a point above or below the list
      ' scrolls it.
      Return LBItemFromPt(ecbDropDownHandle, ips, AutoScroll)
    Else
      Return -1
    End If
  End Function


  ''' <summary>
  ''' Returns index of list item or -1 if none at x,y coordinate.
  ''' </summary>
  ''' <param name="x">X coordinate of the item.</param>
  ''' <param name="y">Y coordinate of the item.</param>
  ''' <param name="AutoScroll"></param>
  ''' <returns>Index of nearest list item or -1 if drop down not open.</returns>
  ''' <remarks></remarks>
  Public Function IndexFromDropDownPoint(ByVal x As Integer, ByVal y As Integer, Optional ByVal AutoScroll As Boolean = True) As Integer
    Return IndexFromDropDownPoint(New Point(x, y), AutoScroll)
  End Function


  ''' <summary>
  '''Takes a point that denotes coordinates relative to the screen and returns coordinates 
  ''' that denote coordinates relative to the client area of the ExtComboBox's drop-down list using frame coordinates
  ''' </summary>
  ''' <param name="p">Location of the point in screen coordinates.</param>
  ''' <returns>The method returns a System.Drawing.Point that contains
  ''' the coordinates of the point, p,  relative to the client area (drop-down
  ''' list client rectangle) of combo box. If drop-down list is not open, method returns Point.Empty.</returns>
  ''' <remarks></remarks>
  Public Function DropDownPointToClient(ByVal p As Point) As Point
    If IsDropDownSubclassPresent() Then
      Dim ips As POINTSTRUCT = GetPointStruct(p)
      ScreenToClient(ecbDropDownHandle, ips)
      Return GetPoint(ips)
    Else
      Return Point.Empty
    End If
  End Function


  ''' <summary>
  ''' Takes a point that denotes coordinates relative to the client area of the drop-down list and returns coordinates 
  ''' that denote coordinates relative to the screen. If drop-down list is not open, method returns Point.Empty.
  ''' </summary>
  ''' <param name="p">Given Location of the point in client coordinates of the drop-down list.</param>
  ''' <returns>The method returns a System.Drawing.Point that contains 
  ''' the coordinates of the point, p,  relative to the screen.</returns>
  ''' <remarks></remarks>
  Public Function DropDownPointToScreen(ByVal p As Point) As Point
    If IsDropDownSubclassPresent() Then
      Dim ips As POINTSTRUCT = GetPointStruct(p)
      ClientToScreen(ecbDropDownHandle, ips)
      Return GetPoint(ips)
    Else
      Return Point.Empty
    End If
  End Function


  ''' <summary>
  ''' Gives rectangle that drop down sits over (using frame coordinates) if drop down is open, else Rectangle.Empty.
  ''' </summary>
  ''' <param name="GetDisplayRectangle">True if you want to get the entire displayed rectangle (windows) coordinates.</param>
  ''' <returns>Returns the rectangle of the client area of drop-down list if GetDisplayRectangle is false, 
  '''  else returns the rectangle of the drop down display window. If drop down is not displayed, this is Rectangle.Empty.</returns>
  ''' <remarks></remarks>
  Public Function DropDownRectangle(Optional GetDisplayRectangle As Boolean = False) As Rectangle
    If IsDropDownSubclassPresent() Then
      Dim rc As RECT
      If GetDisplayRectangle Then
        ' Window rectangles are in screen coordinates.
        ExtComboBox.GetWindowRect(ecbDropDownHandle, rc)
      Else
        ' Client rectangles always start at 0,0, so only the size carries information.
        ExtComboBox.GetClientRect(ecbDropDownHandle, rc)
      End If
      Return New Rectangle(rc.Left, rc.Top, rc.Right - rc.Left, rc.Bottom - rc.Top)
    Else
      Return Rectangle.Empty
    End If
  End Function


  ''' <summary>
  '''Gives visible size of drop down (using frame coordinates) if drop down is open, else Size.Empty.
  ''' </summary>
  ''' <param name="GetDisplaySize">True if you want to get total display size (window) coordinates.</param>
  ''' <returns>Returns Size of the client area of drop-down list if GetDisplaySize 
  '''is false, else returns the Size of the drop down display window. If drop down is not created, this is Size.Empty.</returns>
  ''' <remarks></remarks>
  Public Function DropDownSize(Optional GetDisplaySize As Boolean = False) As Size
    If IsDropDownSubclassPresent() Then
      Dim rc As RECT
      If GetDisplaySize Then
        ExtComboBox.GetWindowRect(ecbDropDownHandle, rc)
      Else
        ExtComboBox.GetClientRect(ecbDropDownHandle, rc)
      End If
      Return New Size(rc.Right - rc.Left, rc.Bottom - rc.Top)
    Else
      Return Size.Empty
    End If
  End Function


  ''' <summary>
  ''' Visible Rectangle of button (might be custom or default)(requires handle creation).
  ''' </summary>
  ''' <returns>Rectangle for button (if handle created) else Rectangle.Empty</returns>
  ''' <remarks></remarks>
  Public Function DropDownButtonRectangle() As Rectangle
    If Me.IsHandleCreated Then Return ecbButtonRectangle
    Return Rectangle.Empty
  End Function


  ''' <summary>
  ''' Display size of button (might be custom or default)
  ''' </summary>
  ''' <returns>Size of button (if handle created) else Size.Empty</returns>
  ''' <remarks></remarks>
  Public Function DropDownButtonSize() As Size
    If Me.IsHandleCreated Then Return ecbButtonSize
    Return Size.Empty
  End Function

#End Region

#Region "Winform - Private Helper"

  Private Sub CheckForNewItemHeight()
    If MyBase.ItemHeight <> ecbItemHeight Then
      ecbItemHeight = MyBase.ItemHeight
      ' Image size and padding are recalculated from the new height only in the designer. At run
      ' time the item height is just recorded.
      If Me.DesignMode() Then Call SetImageInfo(Me.ecbItemHeight, Me.ecbImageSize, Me.ecbImagePadding)
    End If
  End Sub


  ''' <summary>
  ''' Number of pixels to offset text for an item, if items are aligned left.
  ''' </summary>
  ''' <returns>Item text offset (-1 if not aligning text).</returns>
  ''' <remarks></remarks>
  Private Function GetTextOffset() As Integer
    ' Runs over every entry on each measure and draw call, so handling n entries costs n squared
    ' image-size lookups.
    Dim objItems As ObjectCollection = Items
    If objItems.Count = 0 OrElse Not ecbAlignText Then Return -1
    Dim desiredHeight As Integer = If(Me.DrawMode = DrawMode.UseFixedHeight, ecbItemHeight, -1)
    Dim widest As Integer = 0
    Dim siz As Size = ecbImageSize
    For idx As Integer = 0 To objItems.Count - 1
      siz = GetDesiredImageSize(objItems(idx).Image, ecbImageSize, ecbImagePadding, desiredHeight)
      widest = Math.Max(widest, siz.Width)
    Next idx
    ' Example: images 16 and 24 wide with 1 pixel of padding left and right give an offset of 26.
    widest += ecbImagePadding.Left + ecbImagePadding.Right
    Return widest
  End Function

  Private Sub MeasureEntry(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
    e.Graphics.PageUnit = GraphicsUnit.Pixel
    Dim objItems As ObjectCollection = Items
    If e.Index < 0 OrElse e.Index >= objItems.Count Then Exit Sub ' In design mode we can call MeasureItem even though not in list
    Dim sf As New System.Drawing.StringFormat(StringFormatFlags.NoWrap)
    If Not FormattingEnabled Then objItems(e.Index).DisplayString = objItems(e.Index).ToString
    ' -1 leaves the height to the item in variable-height mode.
    Dim desiredHeight As Integer = If(Me.DrawMode = DrawMode.UseFixedHeight, ecbItemHeight, -1)
    Call ExtSupportModule.MeasureImageAndText(e, objItems(e.Index), GetTextOffset(), ecbImageSize, ecbImagePadding, desiredHeight, sf, ecbDisplayMode)
    sf.Dispose()
  End Sub

  ''' <summary>
  ''' Get drop-down button for combo-box and save borders (uses render method).
  ''' </summary>
  ''' <returns>Default button (clipped to borders)</returns>
  ''' <remarks></remarks>
  ''' <remarks>
  ''' I reference the drop-down button in several places, explicitly and implicitly.
  ''' Implicitly, the WM_Paint message on the combo-box (after creation): WM_PAINT=&HF
  ''' Explicitly, DefaultDropDownButton, CustomDropDownButton.Set, WndProc Get
  ''' </remarks>
  Private Function GetDefaultDropDownButton() As Bitmap
    Dim ret As Bitmap = Nothing
    If Me.IsHandleCreated AndAlso DropDownStyle <> ComboBoxStyle.Simple Then
      Try
        ' The custom bitmap is switched off and the control repainted, so DrawToBitmap captures
        ' the system button.
        If ecbCustomButton IsNot Nothing Then
          ecbDrawCustomButton = False ' show default button
          Call Me.Refresh()           ' show it
        End If
        ret = New Bitmap(Me.Width, Me.Height)
        If ecbButtonRectangle <> Rectangle.Empty Then
          ' The whole control is rendered and then cropped to the button rectangle. Without known
          ' button geometry the result is Nothing.
          Me.DrawToBitmap(ret, New Rectangle(New Point(0, 0), Me.Size)) ' hidden drop-down causes problems
          Using Whole As Bitmap = ret
            ret = Whole.Clone(ecbButtonRectangle, Whole.PixelFormat)    ' trim out just the button
          End Using
        Else
          ret.Dispose()
          ret = Nothing
        End If
      Finally
        ' Runs even if rendering throws, so custom button drawing is always restored.
        If ecbCustomButton IsNot Nothing Then
          ecbDrawCustomButton = True ' restore original state (probably CustomDropDownButton True)
          Call Me.Refresh()          ' show it again
        End If
      End Try
    End If
    Return ret
  End Function

#End Region

#Region "Winform - Drop-down List Event Subclass (Custom Events)"

  Private Function GetPointStruct(ByVal p As Point) As POINTSTRUCT
    Return New POINTSTRUCT() With {.X = p.X, .Y = p.Y}
  End Function

  Private Function GetPoint(ByVal p As POINTSTRUCT) As Point
    Return New Point(p.X, p.Y)
  End Function

  Private Function IsDropDownSubclassPresent() As Boolean
    Return ecbDropDownEventSubclasser IsNot Nothing AndAlso ecbDropDownEventSubclasser.IsDropDownSubclassActive
  End Function

#End Region


#Region " IDisposable Support "

  ''' <summary>
  ''' Release resources (subclass cleanup) in propagation from base class.
  ''' </summary>
  ''' <remarks></remarks>
  Public Shadows Sub Dispose()
    ' Runs Finalize directly so the list subclass is released before the base control is disposed.
    Call Me.Finalize()
    Call GC.SuppressFinalize(Me) ' no need to call the finalizer
    Call MyBase.Dispose()
  End Sub

  Protected Overloads Sub Finalize()
    ecbDropDownEventSubclasser.Dispose()
    MyBase.Finalize()
  End Sub

#End Region

End Class
