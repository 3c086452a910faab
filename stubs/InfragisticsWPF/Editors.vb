' Stand-in for the Infragistics WPF editors, which no registry serves: XamTextEditor and XamNumericEditor over the framework's TextBox.
Imports System.Windows
Imports System.Windows.Controls

Namespace Editors

    ''' <summary>
    ''' A text entry whose Value follows its text.
    ''' </summary>
    Public Class XamTextEditor
        Inherits TextBox

        Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Object), GetType(XamTextEditor),
            New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnValueChanged))

        Public Property Value As Object
            Get
                Return GetValue(ValueProperty)
            End Get
            Set(value As Object)
                SetValue(ValueProperty, value)
            End Set
        End Property

        Private Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            CType(d, XamTextEditor).Text = Convert.ToString(e.NewValue)
        End Sub

        Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
            MyBase.OnTextChanged(e)
            If Convert.ToString(Value) <> Text Then Value = Text
        End Sub
    End Class

    ''' <summary>
    ''' Mask, InputMode, MaxDigits and the spin button do nothing in this stub; unlike Infragistics,
    ''' Value is the raw text, never a parsed number.
    ''' </summary>
    Public Class XamNumericEditor
        Inherits XamTextEditor

        Public Shared ReadOnly MaskProperty As DependencyProperty = DependencyProperty.Register("Mask", GetType(String), GetType(XamNumericEditor))

        Public Property InputMode As String
        Public Property IsSpinButtonVisible As Boolean
        Public Property MaxDigits As Integer

        Public Property Mask As String
            Get
                Return CStr(GetValue(MaskProperty))
            End Get
            Set(value As String)
                SetValue(MaskProperty, value)
            End Set
        End Property
    End Class

End Namespace
