' Stand-in for the shared types and the report application server's sort model of Crystal Reports,
' which no registry serves. Only the members that the report framework calls are here.
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.Shared

    Public Class ParameterField
        Public Property Name As String
        Friend Property Value As Object
    End Class

    Public Enum SortDirection
        DescendingOrder = 0
        AscendingOrder = 1
    End Enum

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Enum ExportDestinationType
        NoDestination = 0
        DiskFile = 1
    End Enum

    ''' <summary>The stand-in renders plain text in every format.</summary>
    Public Enum ExportFormatType
        NoFormat = 0
    End Enum

    Public Class ExportOptions
        Public Property DestinationOptions As Object
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportFormatType As ExportFormatType
    End Class

    Public Class ReportPageRequestContext
    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.DataDefModel

    Public Class SortClass
        Public Property SortField As Object
        Public Property Direction As SortDirection = SortDirection.AscendingOrder
    End Class

    Public Class Sorts
        Inherits List(Of SortClass)
    End Class

End Namespace
