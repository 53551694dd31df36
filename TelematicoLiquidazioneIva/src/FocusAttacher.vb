' Defines an attached Boolean Focus property that gives keyboard focus to an element when the
' value changes to True. For a TextBox, select-all is also queued on the dispatcher at Normal
' priority, so it runs after the current work. Changing the value to False does nothing, and
' setting True again while it is already True raises no callback.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Public Class FocusAttacher

    Public Shared ReadOnly FocusProperty As DependencyProperty = DependencyProperty.RegisterAttached("Focus", GetType(Boolean), GetType(FocusAttacher), New PropertyMetadata(False, AddressOf FocusChanged))

    Public Shared Function GetFocus(ByVal d As DependencyObject) As Boolean
        Return CBool(d.GetValue(FocusProperty))
    End Function

    Public Shared Sub SetFocus(ByVal d As DependencyObject, ByVal value As Boolean)
        d.SetValue(FocusProperty, value)
    End Sub

    Private Shared Sub FocusChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)

        If CBool(e.NewValue) Then
            CType(sender, UIElement).Focus()
            If TypeOf sender Is TextBox Then
                CType(sender, UIElement).Dispatcher.BeginInvoke(New Action(Sub() TryCast(sender, TextBox).SelectAll()), DispatcherPriority.Normal)
            End If
        End If
    End Sub


End Class
