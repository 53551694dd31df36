' Contract for editable, disposable, validatable and bindable entities. It adds change tracking
' and a string-to-string dictionary of validation errors.
Imports System.ComponentModel

Public Interface IEntityAncestor
    Inherits IEditableObject
    Inherits IDisposable
    Inherits IDataErrorInfo
    Inherits IBindableObject

#Region " Properties "

    ReadOnly Property LastPropertyModified() As String

    Property Modified() As Boolean

    ReadOnly Property HasErrors() As Boolean

    ReadOnly Property ValidationErrors() As Dictionary(Of String, String)

#End Region

End Interface
