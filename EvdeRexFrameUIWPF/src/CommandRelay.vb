''' <summary>
''' Comando con un Execute e un CanExecute
''' </summary>
''' <remarks></remarks>
Public Class CommandRelay
    Implements ICommandAncestor

    Private ReadOnly _execute As Func(Of Object, Object)
    Private ReadOnly _canExecute As Predicate(Of Object)

    ''' <summary>
    ''' Costruttore
    ''' </summary>
    ''' <param name="execute">Fun che esegue</param>
    ''' <param name="canExecute">Fun che verifica</param>
    Public Sub New(ByVal execute As Func(Of Object, Object), ByVal canExecute As Predicate(Of Object))
        _execute = execute
        _canExecute = canExecute
    End Sub

    Public Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

    ''' <summary>
    ''' Without canExecute the command can always run.
    ''' </summary>
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return _canExecute Is Nothing OrElse _canExecute(parameter)
    End Function

    Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        _execute(parameter)
    End Sub

    Public Sub OnCanExecuteChanged() Implements ICommandAncestor.OnCanExecuteChanged
        RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub

End Class
