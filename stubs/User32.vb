Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' Stand-in for the User32.dll and Comctl32.dll calls of ExtListAndCombo under Mono, reached
''' through libExtListAndComboStubs.so (user32.c). Every answer is worked out from the Mono control
''' behind the handle. Pointers are to the caller's POINT, RECT or COMBOBOXINFO; Windows' BOOL is
''' returned as 1 or 0.
''' </summary>
Public Module User32
    Private Const LB_SETCARETINDEX As Integer = &H19E
    Private Const LB_GETCARETINDEX As Integer = &H19F
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' The caret of a Mono ListBox is its FocusedItem. CB_SETHORIZONTALEXTENT, and anything else,
    ''' answers 0: Mono's drop-down list has no horizontal extent.
    ''' </summary>
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Dim FocusedItem As PropertyInfo = GetType(ListBox).GetProperty("FocusedItem", Hidden)
        Select Case Msg
            Case LB_GETCARETINDEX
                Return CInt(FocusedItem.GetValue(Control.FromHandle(hWnd), Nothing))
            Case LB_SETCARETINDEX
                FocusedItem.SetValue(Control.FromHandle(hWnd), wParam, Nothing)
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Fills rcButton, hwndItem and hwndList of a COMBOBOXINFO from Mono's button area, text box
    ''' and list; a part that has no window yet gives 0.
    ''' </summary>
    Public Function GetComboBoxInfo(ByVal hwndCombo As IntPtr, ByVal Info As IntPtr) As Integer
        Dim Combo As Control = Control.FromHandle(hwndCombo)
        WriteRectangle(Info, 20, CType(GetType(ComboBox).GetField("button_area", Hidden).GetValue(Combo), Rectangle))
        Marshal.WriteIntPtr(Info, 40 + IntPtr.Size, HandleOfPart(Combo, "textbox_ctrl"))
        Marshal.WriteIntPtr(Info, 40 + 2 * IntPtr.Size, HandleOfPart(Combo, "listbox_ctrl"))
        Return 1
    End Function

    Public Function ScreenToClient(ByVal hWnd As IntPtr, ByVal Point As IntPtr) As Integer
        WritePoint(Point, Control.FromHandle(hWnd).PointToClient(ReadPoint(Point)))
        Return 1
    End Function

    Public Function ClientToScreen(ByVal hWnd As IntPtr, ByVal Point As IntPtr) As Integer
        WritePoint(Point, Control.FromHandle(hWnd).PointToScreen(ReadPoint(Point)))
        Return 1
    End Function

    Public Function GetWindowRect(ByVal hWnd As IntPtr, ByVal Rect As IntPtr) As Integer
        Dim Window As Control = Control.FromHandle(hWnd)
        WriteRectangle(Rect, 0, If(Window.Parent Is Nothing, Window.Bounds, Window.Parent.RectangleToScreen(Window.Bounds)))
        Return 1
    End Function

    Public Function GetClientRect(ByVal hWnd As IntPtr, ByVal Rect As IntPtr) As Integer
        WriteRectangle(Rect, 0, New Rectangle(Point.Empty, Control.FromHandle(hWnd).ClientSize))
        Return 1
    End Function

    ''' <summary>
    ''' The index of the item of a drop-down list (or list box) under a screen point, -1 for none.
    ''' </summary>
    Public Function LBItemFromPt(ByVal hLB As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal AutoScroll As Integer) As Integer
        Dim List As Control = Control.FromHandle(hLB)
        Dim Client As Point = List.PointToClient(New Point(X, Y))
        If Not List.ClientRectangle.Contains(Client) Then Return -1
        If TypeOf List Is ListBox Then Return DirectCast(List, ListBox).IndexFromPoint(Client)
        Return CInt(List.GetType().GetMethod("IndexFromPointDisplayRectangle", Hidden).Invoke(List, New Object() {Client.X, Client.Y}))
    End Function

    Private Function HandleOfPart(ByVal Combo As Control, ByVal Field As String) As IntPtr
        Dim Part As Control = CType(GetType(ComboBox).GetField(Field, Hidden).GetValue(Combo), Control)
        Return If(Part IsNot Nothing AndAlso Part.IsHandleCreated, Part.Handle, IntPtr.Zero)
    End Function

    Private Function ReadPoint(ByVal Pointer As IntPtr) As Point
        Return New Point(Marshal.ReadInt32(Pointer, 0), Marshal.ReadInt32(Pointer, 4))
    End Function

    Private Sub WritePoint(ByVal Pointer As IntPtr, ByVal Point As Point)
        Marshal.WriteInt32(Pointer, 0, Point.X)
        Marshal.WriteInt32(Pointer, 4, Point.Y)
    End Sub

    Private Sub WriteRectangle(ByVal Pointer As IntPtr, ByVal Offset As Integer, ByVal Rectangle As Rectangle)
        Marshal.WriteInt32(Pointer, Offset, Rectangle.Left)
        Marshal.WriteInt32(Pointer, Offset + 4, Rectangle.Top)
        Marshal.WriteInt32(Pointer, Offset + 8, Rectangle.Right)
        Marshal.WriteInt32(Pointer, Offset + 12, Rectangle.Bottom)
    End Sub
End Module
