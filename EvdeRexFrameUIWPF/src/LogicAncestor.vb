''' <summary>
''' Base for logic objects with a one-shot dispose pattern and a FatherContext string that only
''' derived classes can assign. OnDispose runs only from an explicit Dispose call and never from the
''' finalizer, because Dispose(False) just marks the object disposed. The _disposed flag stops any
''' second pass.
''' </summary>
Public MustInherit Class LogicAncestor
    Inherits BindableObject
    Implements IDisposable

    Private _disposed As Boolean
    Private m_FatherContext As String

    Protected Overrides Sub Finalize()
        Dispose(False)
        MyBase.Finalize()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                OnDispose()
            End If
            _disposed = True
        End If
    End Sub

    Protected Overridable Sub OnDispose()
    End Sub

    Public Property FatherContext As String
        Get
            Return m_FatherContext
        End Get
        Protected Set(value As String)
            m_FatherContext = value
        End Set
    End Property

End Class
