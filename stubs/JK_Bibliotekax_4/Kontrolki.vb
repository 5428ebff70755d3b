' Stand-in for the maker's library JK_Bibliotekax_4 (not to be had): the input controls. Each raises
' its LostFocus event with itself as the sender.

Public Class JK_CheckBox
    Inherits CheckBox

    Public Event Checked_Event(e As EventArgs)
    Public Event LostFocus_CheckBox(sender As Object, e As EventArgs)

    Public Property Label_Text As String
        Get
            Return Text
        End Get
        Set(value As String)
            Text = value
        End Set
    End Property
    Public Property Label_Text_Align As ContentAlignment
        Get
            Return TextAlign
        End Get
        Set(value As ContentAlignment)
            TextAlign = value
        End Set
    End Property
    Public Property Label_Text_DataPropertyName As String
    Public Property EditMode As Boolean

    Protected Overrides Sub OnCheckedChanged(e As EventArgs)
        MyBase.OnCheckedChanged(e)
        RaiseEvent Checked_Event(e)
    End Sub

    Protected Overrides Sub OnLostFocus(e As EventArgs)
        MyBase.OnLostFocus(e)
        RaiseEvent LostFocus_CheckBox(Me, e)
    End Sub
End Class

Public Class JK_TextBox
    Inherits TextBox

    Public Event LostFocus_TextBox(sender As Object, e As EventArgs)

    Public Sub New()
        ' The program gives its controls a see-through background.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    Public Property Czy_Wartosc_Wymagana As Boolean
    Public Property Text_Typ_Email As Boolean
    Public Property Validated_PictureBox_Visible As Boolean
    Public Property Pokaz_Ramke As Boolean
        Get
            Return BorderStyle <> BorderStyle.None
        End Get
        Set(value As Boolean)
            BorderStyle = If(value, BorderStyle.FixedSingle, BorderStyle.None)
        End Set
    End Property

    Protected Overrides Sub OnLostFocus(e As EventArgs)
        MyBase.OnLostFocus(e)
        RaiseEvent LostFocus_TextBox(Me, e)
    End Sub
End Class

Public Class JK_ComboBox
    Inherits ComboBox

    Public Event LostFocus_ComboBox(sender As Object, e As EventArgs)

    Public Sub New()
        ' Each list keeps its own position, also when two lists share one data source.
        BindingContext = New BindingContext
    End Sub

    ''' <summary>
    ''' The program gives its controls a see-through background, which the list's edit box can't
    ''' show: such a colour keeps the list's own background.
    ''' </summary>
    Public Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As Color)
            If value.A = 255 Then MyBase.BackColor = value
        End Set
    End Property

    Public Property Czy_Wartosc_Wymagana As Boolean
    Public Property Text_Typ_Email As Boolean
    Public Property Validated_PictureBox_Visible As Boolean

    Protected Overrides Sub OnLostFocus(e As EventArgs)
        MyBase.OnLostFocus(e)
        RaiseEvent LostFocus_ComboBox(Me, e)
    End Sub
End Class

Public Class JK_DateTime
    Inherits DateTimePicker

    Public Sub New()
        Format = DateTimePickerFormat.Custom
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    ''' <summary>
    ''' Shows the time after the date.
    ''' </summary>
    Public Property Pokaz_Czas As Boolean
        Get
            Return CustomFormat.Contains("HH")
        End Get
        Set(value As Boolean)
            CustomFormat = If(value, "yyyy-MM-dd HH:mm", "yyyy-MM-dd")
        End Set
    End Property

End Class
