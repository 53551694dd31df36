Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Microsoft.Windows.Controls

Namespace TalnoVia.Frame.UI.WPF.Controls

    ''' <summary>
    ''' Casella numerica intera: Value segue il testo digitato, filtrato come in NumericTextBox, e
    ''' le frecce su e giu' lo aumentano o diminuiscono di uno.
    ''' </summary>
    Public Class NumericUpDown
        Inherits NumericTextBox

        ''' <summary>
        ''' Value starts at 0 and binds two-way by default, so a binding that gives no Mode writes
        ''' each typed number back to its source; OnValueChanged then keeps Text in step with Value.
        ''' </summary>
        Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Integer), GetType(NumericUpDown),
            New FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnValueChanged))

        Public Property Value As Integer
            Get
                Return CInt(GetValue(ValueProperty))
            End Get
            Set(ByVal value As Integer)
                SetValue(ValueProperty, value)
            End Set
        End Property

        Public Sub New()
            ' Text is set to match the default Value of 0, because OnValueChanged does not run for
            ' a default value and the box would otherwise start empty.
            Text = "0"
        End Sub

        Public Sub Spin(ByVal direction As SpinDirection)
            ' The change goes through the Value setter, so OnValueChanged rewrites Text and any
            ' two-way binding receives the new number.
            Value += If(direction = SpinDirection.Increase, 1, -1)
        End Sub

        Private Shared Sub OnValueChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim box = CType(d, NumericUpDown)
            Dim typed As Integer
            ' Text is rewritten only when it does not already parse to the new value. When the
            ' user types "007", Value becomes 7, the text still parses to 7, and it stays as typed
            ' with the caret in place. Rewriting it would also start OnTextChanged again.
            If Not (Integer.TryParse(box.Text, typed) AndAlso typed = CInt(e.NewValue)) Then box.Text = e.NewValue.ToString()
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As TextChangedEventArgs)
            MyBase.OnTextChanged(e)
            Dim typed As Integer
            ' Text that does not parse, such as an empty box or a lone "-", leaves Value at its
            ' last number.
            If Integer.TryParse(Text, typed) Then Value = typed
        End Sub

        Protected Overrides Sub OnPreviewKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnPreviewKeyDown(e)
            ' Both statements after Then belong to the single-line If, so Up and Down are marked
            ' handled only when they spin, and the key goes no further.
            If e.Key = Key.Up Then Spin(SpinDirection.Increase) : e.Handled = True
            If e.Key = Key.Down Then Spin(SpinDirection.Decrease) : e.Handled = True
        End Sub

    End Class

End Namespace
