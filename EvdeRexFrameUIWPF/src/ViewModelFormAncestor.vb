Imports System.ComponentModel

''' <summary>
''' Definisce la base per le classi di View Model.
''' </summary>
Public MustInherit Class ViewModelFormAncestor
    Implements INotifyPropertyChanged, System.IDisposable

    ''' <summary>
    ''' Evento notifica aggiornamento proprieta'.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Notifica che una proprietà è cambiata.
    ''' </summary>
    ''' <param name="propertyName">Nome della proprietà cambiata.</param>
    Public Sub RaisePropertyChanged(ByVal propertyName As String)
        ' The name must match the bound property exactly, or the binding will not refresh.
        ' RaiseEvent does nothing when no one is listening.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Evento di distruzione.
    ''' </summary>
    Public Event Disposed As Action

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ' Dispose(disposing As Boolean) - Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        ' Only records that disposal happened. Repeated calls just set the flag again, so
        ' overrides put their cleanup here.
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
