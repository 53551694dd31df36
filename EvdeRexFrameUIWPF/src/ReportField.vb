''' <summary>
''' Campi di report
''' </summary>
''' <remarks></remarks>
Public Class ReportField
    Implements IEquatable(Of ReportField), IComparable(Of ReportField), IReportField

#Region "Variables"

    Protected Const _strDefaultReportToLink As String = "DEFAULT"

    Protected _strReportToLink As String

    Private m_Name As String

    Private m_Value As Object

    Private m_Type As ReportFieldType

    Private m_Parameter As Object

#End Region

#Region "Properties"

    ''' <summary>
    ''' Report al quale collegare il campo
    ''' </summary>
    ''' <value>Report</value>
    ''' <returns>Report</returns>
    ''' <remarks></remarks>
    Public Property ReportToLink() As String Implements IReportField.ReportToLink
        Get
            ' Never returns Nothing: an unset link reads as an empty string.
            If Not String.IsNullOrEmpty(_strReportToLink) Then
                Return _strReportToLink
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            ' Nothing or an empty string is stored as "DEFAULT", so a field built without a report
            ' name links to "DEFAULT".
            If String.Empty = value OrElse value Is Nothing OrElse "" = value Then
                _strReportToLink = _strDefaultReportToLink
            Else
                _strReportToLink = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nome del campo
    ''' </summary>
    ''' <value>Nome del campo</value>
    ''' <returns>Nome del campo</returns>
    ''' <remarks></remarks>
    Public Property Name() As String Implements IReportField.Name
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    ''' <summary>
    ''' Valore del campo
    ''' </summary>
    ''' <value>Valore</value>
    ''' <returns>Valore</returns>
    ''' <remarks></remarks>
    Public Property Value() As Object Implements IReportField.Value
        Get
            Return m_Value
        End Get
        Set(ByVal value As Object)
            m_Value = value
        End Set
    End Property

    ''' <summary>
    ''' Tipo del campo
    ''' </summary>
    ''' <value>ReportFieldType</value>
    ''' <returns>ReportFieldType</returns>
    ''' <remarks></remarks>
    Public Property Type() As ReportFieldType Implements IReportField.Type
        Get
            Return m_Type
        End Get
        Set(ByVal value As ReportFieldType)
            m_Type = value
        End Set
    End Property

    ''' <summary>
    ''' Parametri
    ''' </summary>
    ''' <value>Parametri</value>
    ''' <returns>Parametri</returns>
    ''' <remarks></remarks>
    Public Property Parameter() As Object Implements IReportField.Parameter
        Get
            Return m_Parameter
        End Get
        Set(ByVal value As Object)
            m_Parameter = value
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Costruttore
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal strName As String)
        ' Example: New("Total") gives ReportToLink "DEFAULT", an empty-string Value and type
        ' FIELD_STRING.
        Me.New("", strName, "", ReportFieldType.FIELD_STRING)
    End Sub

    ''' <summary>
    ''' Costruttore
    ''' </summary>
    ''' <param name="strName">Nome del campo</param>
    ''' <param name="strValue">Valore</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strName As String, ByVal strValue As Object)
        ' Type is always FIELD_STRING here, even for numeric or date values. Use the four-argument
        ' constructor to set another type.
        Me.New("", strName, strValue, ReportFieldType.FIELD_STRING)
    End Sub

    ''' <summary>
    ''' Costruttore
    ''' </summary>
    ''' <param name="strReportToLink">Report</param>
    ''' <param name="strName">Nome del campo</param>
    ''' <param name="strValue">Valore</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strReportToLink As String, ByVal strName As String, ByVal strValue As Object)
        Me.New(strReportToLink, strName, strValue, ReportFieldType.FIELD_STRING)
    End Sub

    ''' <summary>
    ''' Costruttore
    ''' </summary>
    ''' <param name="strReportToLink">Report</param>
    ''' <param name="strName">Nome del campo</param>
    ''' <param name="strValue">Valore</param>
    ''' <param name="type">Tipo del campo</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strReportToLink As String, ByVal strName As String, ByVal strValue As Object, ByVal type As ReportFieldType)
        Me.ReportToLink = strReportToLink
        Me.Name = strName
        Me.Value = strValue
        Me.Type = type
        ' Parameter always starts as Nothing, because no constructor takes it.
        Me.Parameter = Nothing
    End Sub

#End Region

#Region "Functions"

    Public Function CompareTo(ByVal other As ReportField) As Integer Implements IComparable(Of ReportField).CompareTo
        ' Ordering uses Name only, with culture-sensitive string comparison. Both this Name and
        ' other must be non-null.
        Return Name.CompareTo(other.Name)
    End Function

    Public Overloads Function Equals(ByVal other As ReportField) As Boolean Implements IEquatable(Of ReportField).Equals
        ' Equality uses Name only and is case-sensitive. Two fields with the same name but
        ' different values or links count as equal.
        Return Name.Equals(other.Name)
    End Function

#End Region

End Class
