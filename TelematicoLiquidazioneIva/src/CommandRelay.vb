''' <summary>
''' The framework's CommandRelay as this program's own ICommandAncestor.
''' </summary>
Public Class CommandRelay
    Inherits EvdeRex.Frame.UI.WPF.CommandRelay
    Implements ICommandAncestor

    Public Sub New(ByVal execute As Func(Of Object, Object), ByVal canExecute As Predicate(Of Object))
        MyBase.New(execute, canExecute)
    End Sub

    Public Shadows Sub OnCanExecuteChanged() Implements ICommandAncestor.OnCanExecuteChanged
        MyBase.OnCanExecuteChanged()
    End Sub

End Class
