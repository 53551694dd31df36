''' <summary>
''' Data source of the DataSet kind: named DataSet objects live in a dictionary created empty by the
''' constructor; the property has no setter, so callers fill that same dictionary in place.
''' </summary>
Public Class ReportDataSourceDataSet
    Implements IReportDataSourceDataSet

    Private m_Sources As Dictionary(Of String, DataSet)

    Public ReadOnly Property DataSourceType() As ReportDataSourceType Implements IReportDataSourceDataSet.DataSourceType
        Get
            Return ReportDataSourceType.DataSet
        End Get
    End Property

    Public ReadOnly Property Sources() As Dictionary(Of String, DataSet) Implements IReportDataSourceDataSet.Sources
        Get
            Return m_Sources
        End Get
    End Property

    Public Sub New()
        m_Sources = New Dictionary(Of String, DataSet)
    End Sub

End Class
