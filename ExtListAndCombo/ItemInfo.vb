' Holds one list entry: its value, plus an image, font, fore and back colors, and an optional
' fixed display string. Once the entry is attached to a list control through ExtControl, any of
' those visuals still unset are filled from that control. After that, setting Nothing on them
' falls back to the control's own values. Display text is the fixed string if one is set.
' Otherwise it is computed from the value by reading the property named by the control's display
' member through reflection, or by using the value's ToString. The control link and fixed string
' are left out of serialization.
Imports System.Drawing
Imports System.Windows.Forms

<Serializable(), System.ComponentModel.Browsable(True)> Public Class ItemInfo

#Region "Backing fields"

    Private itiValue As Object
    Private itiImage As Image
    Private itiFont As Font
    Private itiColor, itiBackColor As Color
    ''' <summary>
    ''' Nothing here means the display text is computed on each read rather than stored.
    ''' </summary>
    <NonSerialized()> Private itiDisplayString As String = Nothing
    <NonSerialized()> Private itiExtControl As ListControl

#End Region

#Region "Friend properties"

    Friend Property ExtControl() As ListControl
        Get
            Return itiExtControl
        End Get
        Set(ByVal value As ListControl)
            ' The flags passed here omit the NotNull bit, and a Nothing value is handled just
            ' below.
            VerifyControlType(value, ControlVerificationFlags.ExtListBox Or ControlVerificationFlags.ExtComboBox)
            If value Is Nothing Then
                ' Detaching keeps whatever image, font and colors were already taken from the
                ' previous control.
                Beep()
                itiExtControl = Nothing
                Exit Property
            End If
            itiExtControl = value
            ' Only fields still unset are filled, so visuals given explicitly survive being
            ' attached.
            If itiImage Is Nothing Then
                itiImage = GetDefaultImage(value)
            End If
            If itiFont Is Nothing Then
                itiFont = value.Font
            End If
            ' For the Color structure Nothing is its default value, so this detects a color that
            ' was never set.
            If itiColor = Nothing Then
                itiColor = value.ForeColor
            End If
            If itiBackColor = Nothing Then
                itiBackColor = value.BackColor
            End If
        End Set
    End Property

    Friend Property DisplayString() As String
        Get
            ' Assigning Nothing to DisplayString switches back to computing the text from the
            ' value.
            If itiDisplayString Is Nothing Then
                Return GetDisplayString(Me)
            Else
                Return itiDisplayString
            End If
        End Get
        Set(ByVal value As String)
            itiDisplayString = value
        End Set
    End Property

#End Region

#Region "Public constructor"

    ''' <summary>
    ''' Assignments go through the property setters, so a Nothing value becomes an empty string.
    ''' With no control attached yet, Nothing visuals stay unset until ExtControl is assigned.
    ''' </summary>
    Public Sub New(ByVal Value As Object, Optional ByVal Image As Image = Nothing, Optional ByVal Font As Font = Nothing, Optional ByVal Color As Color = Nothing, Optional ByVal BackColor As Color = Nothing)

        Me.Value = Value
        Me.Image = Image
        Me.Font = Font
        Me.Color = Color
        Me.BackColor = BackColor
    End Sub

#End Region

#Region "Public properties"

    Public Property Value() As Object
        Get
            Return itiValue
        End Get
        Set(ByVal value As Object)
            ' Because the constructor always runs this setter, Value is never Nothing on a
            ' constructed item.
            If value Is Nothing Then
                itiValue = ""
            Else
                itiValue = value
            End If
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return itiImage
        End Get
        Set(ByVal value As Image)
            ' Before a control is attached, Nothing is stored as is; after that it means "use the
            ' control's default".
            If value Is Nothing AndAlso itiExtControl IsNot Nothing Then
                itiImage = GetDefaultImage(itiExtControl)
            Else
                itiImage = value
            End If
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return itiFont
        End Get
        Set(ByVal value As Font)
            If value Is Nothing AndAlso itiExtControl IsNot Nothing Then
                itiFont = itiExtControl.Font
            Else
                itiFont = value
            End If
        End Set
    End Property

    Public Property Color() As Color
        Get
            Return itiColor
        End Get
        Set(ByVal value As Color)
            If value = Nothing AndAlso itiExtControl IsNot Nothing Then
                itiColor = itiExtControl.ForeColor
            Else
                itiColor = value
            End If
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return itiBackColor
        End Get
        Set(ByVal value As Color)
            If value = Nothing AndAlso itiExtControl IsNot Nothing Then
                itiBackColor = itiExtControl.BackColor
            Else
                itiBackColor = value
            End If
        End Set
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' The copy refers to the same Image and Font objects. Only an explicitly set display string is
    ''' carried over. ExtControl is assigned last, so its fill-from-control step finds the fields
    ''' already set.
    ''' </summary>
    Public Function Copy() As ItemInfo
        Copy = New ItemInfo(itiValue, itiImage, itiFont, itiColor, itiBackColor)
        With Copy
            .DisplayString = itiDisplayString
            .ExtControl = itiExtControl
        End With
    End Function

    ''' <summary>
    ''' List controls showing the item call ToString, so they see the same text as DisplayString.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.DisplayString
    End Function

#End Region

#Region "Private methods"

    Private Function GetDisplayString(ByVal ItemInfo As ItemInfo) As String
        If ItemInfo Is Nothing OrElse ItemInfo.Value Is Nothing Then
            Return ""
        End If
        With ItemInfo
            ' An empty or missing display member name means the value's own ToString is used.
            Dim DisplayMember As String = GetDisplayMember(.ExtControl)
            If String.IsNullOrEmpty(DisplayMember) Then
                Return .Value.ToString
            End If
            Dim Prop As Reflection.PropertyInfo
            Try
                ' GetProperty by name alone throws AmbiguousMatchException when several public
                ' properties share the name, such as one hiding a base class property. The retry
                ' below restricts the search to properties declared on the runtime type itself.
                Prop = ItemInfo.Value.GetType.GetProperty(DisplayMember)
                If Prop IsNot Nothing Then
                    ' If the property returns Nothing, ToString throws, and the general catch
                    ' falls back to the value's ToString.
                    Return Prop.GetValue(.Value, Nothing).ToString
                Else
                    Return .Value.ToString
                End If
            Catch amEx As Reflection.AmbiguousMatchException
                Try
                    Prop = .Value.GetType.GetProperty(DisplayMember, Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
                    If Prop IsNot Nothing Then
                        Return Prop.GetValue(.Value, Nothing).ToString
                    Else
                        Return .Value.ToString
                    End If
                Catch amEx2 As Reflection.AmbiguousMatchException
                    Return .Value.ToString
                Catch ex As Exception
                    Return .Value.ToString
                End Try
            Catch ex As Exception
                ' Any other reflection failure, such as an indexed property or a throwing getter,
                ' also falls back to the value's ToString.
                Return .Value.ToString
            End Try
        End With
    End Function

#End Region

End Class
