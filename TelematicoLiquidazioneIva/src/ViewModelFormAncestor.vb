' Base class for form view models. It exposes a public RaisePropertyChanged that fires
' INotifyPropertyChanged for bindings, and the Dispose pattern that derived classes extend by
' overriding Dispose(Boolean).
Imports System.ComponentModel

Public MustInherit Class ViewModelFormAncestor
    Implements INotifyPropertyChanged
    Implements IDisposable

#Region " INotifyPropertyChanged "

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) _
        Implements INotifyPropertyChanged.PropertyChanged

    Public Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

#Region " IDisposable "

    Private disposedValue As Boolean

    Public Event Disposed As Action

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        If Not Me.disposedValue Then

        End If
        ' The flag is set unconditionally, so repeated Dispose calls do no further work here.
        Me.disposedValue = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
