''' <summary>
''' Puts controls on a form of their own and shows it, as a program would, pumping its messages.
''' </summary>
Module Shown
    Function ShowOnForm(ByVal ParamArray Controls() As Control) As Form
        Dim Form As New Form With {.ClientSize = New Size(420, 320)}
        Form.Controls.AddRange(Controls)
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    Function Render(ByVal Control As Control) As Bitmap
        Application.DoEvents()
        Dim Bitmap As New Bitmap(Control.Width, Control.Height)
        Control.DrawToBitmap(Bitmap, New Rectangle(Point.Empty, Control.Size))
        Return Bitmap
    End Function

    Function Filled(ByVal Color As Color, Optional ByVal Size As Integer = 8) As Bitmap
        Dim Bitmap As New Bitmap(Size, Size)
        Using g As Graphics = Graphics.FromImage(Bitmap)
            g.Clear(Color)
        End Using
        Return Bitmap
    End Function

    ''' <summary>
    ''' The values of the items of either control.
    ''' </summary>
    Function Values(ByVal Control As Object) As Object()
        Return CType(Control.Items.ToArray(), ItemInfo()).Select(Function(i) i.Value).ToArray()
    End Function

    ''' <summary>
    ''' Sends a message as Mono's message loop delivers it, to every NativeWindow on the handle.
    ''' </summary>
    Sub SendAsMono(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr)
        Dim WinForms As Reflection.Assembly = GetType(Control).Assembly
        Dim MsgType As Type = WinForms.GetType("System.Windows.Forms.Msg")
        Dim Send = WinForms.GetType("System.Windows.Forms.XplatUI").GetMethod("SendMessage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static, Nothing, {GetType(IntPtr), MsgType, GetType(IntPtr), GetType(IntPtr)}, Nothing)
        Send.Invoke(Nothing, New Object() {hWnd, [Enum].ToObject(MsgType, Msg), wParam, lParam})
    End Sub
End Module
