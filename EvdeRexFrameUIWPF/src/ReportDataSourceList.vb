''' <summary>
''' Data source of the MemoryList kind: named enumerable collections live in a dictionary created
''' empty by the constructor; the property has no setter, so callers fill that same dictionary in
''' place.
''' </summary>
Public Class ReportDataSourceList
    Implements IReportDataSourceList

    Private m_Sources As Dictionary(Of String, IEnumerable)

    Public ReadOnly Property DataSourceType() As ReportDataSourceType Implements IReportDataSourceList.DataSourceType
        Get
            Return ReportDataSourceType.MemoryList
        End Get
    End Property

    Public ReadOnly Property Sources() As Dictionary(Of String, IEnumerable) Implements IReportDataSourceList.Sources
        Get
            Return m_Sources
        End Get
    End Property

    Public Sub New()
        m_Sources = New Dictionary(Of String, IEnumerable)
    End Sub

End Class
