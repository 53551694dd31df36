''' <summary>
''' Report Exception
''' </summary>
Public Class ReportException
    Inherits ApplicationException

    ''' <summary>
    ''' Holds the ReportExceptionType given to either constructor; it stays settable after
    ''' construction.
    ''' </summary>
    Private m_ErrorID As ReportExceptionType

    ''' <summary>
    ''' Identificativo dell'errore
    ''' </summary>
    ''' <value>ReportExceptionType</value>
    ''' <returns>ReportExceptionType</returns>
    ''' <remarks></remarks>
    Public Property ErrorID() As ReportExceptionType
        Get
            Return m_ErrorID
        End Get
        Set(ByVal value As ReportExceptionType)
            m_ErrorID = value
        End Set
    End Property

    ''' <summary>
    ''' Message-only form; the error kind is stored through the ErrorID property.
    ''' </summary>
    Public Sub New(ByVal enuID As ReportExceptionType, ByVal strMessage As String)
        MyBase.New(strMessage)

        Me.ErrorID = enuID
    End Sub

    ''' <summary>
    ''' Same as above, but keeps objEx as the inner exception so the underlying failure stays
    ''' reachable.
    ''' </summary>
    Public Sub New(ByVal enuID As ReportExceptionType, ByVal strMessage As String, ByVal objEx As Exception)
        MyBase.New(strMessage, objEx)

        Me.ErrorID = enuID
    End Sub
End Class
