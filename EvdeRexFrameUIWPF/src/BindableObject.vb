Imports System.ComponentModel

''' <summary>
''' Base of the logic classes: RaisePropertyChanged raises PropertyChanged while
''' IsPropertyChangedEventEnabled is on, as it is from the start.
''' </summary>
Public MustInherit Class BindableObject
    Implements IBindableObject, INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property IsPropertyChangedEventEnabled As Boolean = True Implements IBindableObject.IsPropertyChangedEventEnabled

    Public Sub RaisePropertyChanged(propertyName As String) Implements IBindableObject.RaisePropertyChanged
        If IsPropertyChangedEventEnabled Then RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
