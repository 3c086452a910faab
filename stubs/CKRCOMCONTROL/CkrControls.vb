' Stand-in for CKRCOMCONTROL, the maker's WPF controls that no registry serves: the dialog buttons and the year, month and date entries.
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' The OK (確定, default) and Cancel (キャンセル) buttons at the bottom of a dialog.
''' </summary>
Public Class CkrSelectDialogBottom
    Inherits StackPanel

    Public Event OnOkClick(sender As Object, e As RoutedEventArgs)
    Public Event OnCancelClick(sender As Object, e As RoutedEventArgs)

    Public Sub New()
        Orientation = Orientation.Horizontal
        HorizontalAlignment = HorizontalAlignment.Right
        Dim btnOk As New Button With {.Content = "確定", .IsDefault = True, .Width = 90, .Margin = New Thickness(4)}
        Dim btnCancel As New Button With {.Content = "キャンセル", .IsCancel = True, .Width = 90, .Margin = New Thickness(4)}
        AddHandler btnOk.Click, Sub(sender, e) RaiseEvent OnOkClick(Me, e)
        AddHandler btnCancel.Click, Sub(sender, e) RaiseEvent OnCancelClick(Me, e)
        Children.Add(btnOk)
        Children.Add(btnCancel)
    End Sub
End Class

''' <summary>
''' Entry of a date as digits (yyyymmdd); Value is 0 while the text is no number.
''' </summary>
Public Class CkrCtrlYmdJP
    Inherits TextBox

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Integer), GetType(CkrCtrlYmdJP),
        New FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnValueChanged))

    Public Property Value As Integer
        Get
            Return CInt(GetValue(ValueProperty))
        End Get
        Set(value As Integer)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Public Sub New()
        MaxLength = 8
    End Sub

    Private Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim ctl As CkrCtrlYmdJP = CType(d, CkrCtrlYmdJP)
        If ctl.TextValue() <> CInt(e.NewValue) Then ctl.Text = If(CInt(e.NewValue) = 0, "", e.NewValue.ToString())
    End Sub

    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
        MyBase.OnTextChanged(e)
        Value = TextValue()
    End Sub

    Private Function TextValue() As Integer
        Dim result As Integer
        Return If(Integer.TryParse(Text, result), result, 0)
    End Function
End Class

''' <summary>
''' Entry of a year and month (yyyymm).
''' </summary>
Public Class CkrCtrlYmJP
    Inherits CkrCtrlYmdJP

    Public Sub New()
        MaxLength = 6
    End Sub
End Class

''' <summary>
''' Entry of a year (yyyy).
''' </summary>
Public Class CkrCtrlYJP
    Inherits CkrCtrlYmdJP

    Public Sub New()
        MaxLength = 4
    End Sub
End Class
