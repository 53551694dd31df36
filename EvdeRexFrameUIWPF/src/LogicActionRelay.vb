''' <summary>
''' Gestione azione con un Esecute e CanExecute
''' </summary>
''' <remarks></remarks>
Public Class LogicActionRelay
    Implements ILogicAction

    ''' <summary>
    ''' Esegue l'azione
    ''' </summary>
    ''' <param name="param">Parametro</param>
    ''' <remarks></remarks>
    Private ReadOnly _execute As Func(Of Object, Object)

    ''' <summary>
    ''' Verifica che l'azione possa essere eseguita
    ''' </summary>
    ''' <param name="param">Parametro</param>
    ''' <remarks></remarks>
    Private ReadOnly _canExecute As Predicate(Of Object)

    ''' <summary>
    ''' Verifica che l'azione sia visibile
    ''' </summary>
    ''' <param name="param">Parametro</param>
    ''' <remarks></remarks>
    Private ReadOnly _isVisible As Predicate(Of Object)

    ''' <summary>
    ''' Costruttore
    ''' </summary>
    ''' <param name="execute">Fun che esegue</param>
    ''' <param name="canExecute">Fun che verifica</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal execute As Func(Of Object, Object), ByVal canExecute As System.Predicate(Of Object))
        ' The two predicates are optional. Without canExecute the action can always run, and this
        ' overload leaves isVisible unset, so the action is always visible.
        _execute = execute
        _canExecute = canExecute
    End Sub

    ''' <summary>
    ''' Costruttore
    ''' </summary>
    ''' <param name="execute">Fun che esegue</param>
    ''' <param name="canExecute">Fun che verifica</param>
    ''' <param name="isVisible">Fun che verifica visibile</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal execute As Func(Of Object, Object), ByVal canExecute As System.Predicate(Of Object), ByVal isVisible As System.Predicate(Of Object))
        Me.New(execute, canExecute)
        _isVisible = isVisible
    End Sub

    ''' <summary>
    ''' Evento di gestione cambio stato azione
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ActionStatusChanged As EventHandler Implements ILogicAction.ActionStatusChanged

    ''' <summary>
    ''' Verifica che l'azione possa essere eseguita
    ''' </summary>
    ''' <param name="parameter">Parametro</param>
    ''' <returns>Se e' visibile oppure no</returns>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ILogicAction.CanExecute
        ' A missing predicate counts as True, so only a supplied predicate can disable the action.
        Return _canExecute Is Nothing OrElse _canExecute(parameter)
    End Function

    ''' <summary>
    ''' Esegue la funzione associata
    ''' </summary>
    ''' <param name="parameter">Parametro</param>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Execute(ByVal parameter As Object) As Object Implements ILogicAction.Execute
        ' Calls the delegate given to the constructor directly, so an execute function must always
        ' be supplied. Its result is passed back unchanged.
        Return _execute(parameter)
    End Function

    ''' <summary>
    ''' Evento che avviene al cambiamento dello stato
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OnActionStatusChanged() Implements ILogicAction.OnActionStatusChanged
        ' Listeners hear of a change only when this is called. A change in what the predicates
        ' would return raises nothing by itself.
        RaiseEvent ActionStatusChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Verifica che l'azione sia visibile
    ''' </summary>
    ''' <param name="parameter">Parametro</param>
    ''' <returns>Se e' eseguibile oppure no</returns>
    ''' <remarks></remarks>
    Public Overridable Function IsVisible(ByVal parameter As Object) As Boolean Implements ILogicAction.IsVisible
        ' Same rule as CanExecute: with no predicate the action is visible.
        Return _isVisible Is Nothing OrElse _isVisible(parameter)
    End Function

End Class
