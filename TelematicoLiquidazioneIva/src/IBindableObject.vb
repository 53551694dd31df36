''' <summary>
''' Implementers raise PropertyChanged through RaisePropertyChanged; IsPropertyChangedEventEnabled
''' switches those notifications on or off.
''' </summary>
Public Interface IBindableObject

    ''' <summary>
    ''' Invoca l'evento PropertyChanged, che notifica i cambiamenti di valore a tutti gli osservatori (ad esempio i Behavior applicati su controlli WPF)
    ''' </summary>
    ''' <param name="propertyName">Nome della proprietà cambiata</param>
    ''' <remarks></remarks>
    Sub RaisePropertyChanged(ByVal propertyName As String)

    ''' <summary>
    ''' Indica se sono attive o meno le notifiche 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property IsPropertyChangedEventEnabled() As Boolean

End Interface
