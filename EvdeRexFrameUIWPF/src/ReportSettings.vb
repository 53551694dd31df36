' Holds the settings for one report: file, title, printer and copies, paper layout, data source,
' parameter and field lists, and selection formulas. Nearly every property only stores what the
' caller sets; the constructor is the sole logic, creating the three empty field collections and
' an empty formula dictionary and fixing the Boolean defaults. The field collections are read-only
' properties, so callers fill the instances made here instead of replacing them. The print view
' model reads title, file name, printer and copies and writes printer and copies back just before
' printing; the print helper reads the title.
Imports System.Collections.ObjectModel

''' <summary>
''' Gestione interfaccia report
''' </summary>
''' <remarks></remarks>
Public Class ReportSettings
    Implements IReportSettings

    Private m_ReportTitle As String
    Private m_BackgroundFileName As String
    Private m_BackgroundReportName As String
    Private m_PageContentHeight As Integer
    Private m_PageContentWidth As Integer
    ''' <summary>
    ''' Being a structure, the margins come back from PageMargins as a copy; to change one side,
    ''' build or modify a ReportPageMargins and assign the whole value back.
    ''' </summary>
    Private m_PageMargins As ReportPageMargins
    Private m_PaperOrientation As ReportPaperOrientation
    Private m_PaperSize As ReportPaperSize
    Private m_PaperSource As ReportPaperSource
    Private m_PaperSourceName As String
    Private m_PrinterDuplex As ReportPrinterDuplex
    Private m_PrinterName As String
    Private m_ReportCopies As Integer
    Private m_ReportFileName As String
    Private m_ThrowErrors As Boolean
    ''' <summary>
    ''' Holds one of the data source kinds, such as the DataSet, in-memory list or database classes,
    ''' each reporting its own DataSourceType.
    ''' </summary>
    Private m_DataSource As IReportDataSource
    Private m_Parameters As Collection(Of IReportField)
    Private m_ExtraFields As Collection(Of IReportField)
    Private m_SortFields As Collection(Of IReportField)
    Private m_DisplayGroupTree As Boolean
    Private m_EnableDrillDown As Boolean
    Private m_RecordSelectionFormula As Dictionary(Of String, String)
    ''' <summary>
    ''' Shared by every instance and writable as a plain field, so a change affects all reports; its
    ''' text equals what ReportField stores as the link when given an empty report name.
    ''' </summary>
    Public Shared DefaultDataReport As String = "DEFAULT"

    ''' <summary>
    ''' An empty or Nothing title makes both preview paths call the viewer without a title argument;
    ''' any other value is passed through to it.
    ''' </summary>
    Public Property ReportTitle() As String Implements IReportSettings.ReportTitle
        Get
            Return m_ReportTitle
        End Get
        Set(ByVal value As String)
            m_ReportTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Immagine di sfondo: Path
    ''' </summary>
    ''' <value>Path del file dell'immagine</value>
    ''' <returns>Path del file dell'immagine</returns>
    ''' <remarks></remarks>
    Public Property BackgroundFileName() As String Implements IReportSettings.BackgroundFileName
        Get
            Return m_BackgroundFileName
        End Get
        Set(ByVal value As String)
            m_BackgroundFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Immagine di sfondo: nome report
    ''' </summary>
    ''' <value>Nome report</value>
    ''' <returns>Nome report</returns>
    ''' <remarks></remarks>
    Public Property BackgroundReportName() As String Implements IReportSettings.BackgroundReportName
        Get
            Return m_BackgroundReportName
        End Get
        Set(ByVal value As String)
            m_BackgroundReportName = value
        End Set
    End Property

    Public Property PageContentHeight() As Integer Implements IReportSettings.PageContentHeight
        Get
            Return m_PageContentHeight
        End Get
        Set(ByVal value As Integer)
            m_PageContentHeight = value
        End Set
    End Property

    Public Property PageContentWidth() As Integer Implements IReportSettings.PageContentWidth
        Get
            Return m_PageContentWidth
        End Get
        Set(ByVal value As Integer)
            m_PageContentWidth = value
        End Set
    End Property

    Public Property PageMargins() As ReportPageMargins Implements IReportSettings.PageMargins
        Get
            Return m_PageMargins
        End Get
        Set(ByVal value As ReportPageMargins)
            m_PageMargins = value
        End Set
    End Property

    Public Property PaperOrientation() As ReportPaperOrientation Implements IReportSettings.PaperOrientation
        Get
            Return m_PaperOrientation
        End Get
        Set(ByVal value As ReportPaperOrientation)
            m_PaperOrientation = value
        End Set
    End Property

    Public Property PaperSize() As ReportPaperSize Implements IReportSettings.PaperSize
        Get
            Return m_PaperSize
        End Get
        Set(ByVal value As ReportPaperSize)
            m_PaperSize = value
        End Set
    End Property

    Public Property PaperSource() As ReportPaperSource Implements IReportSettings.PaperSource
        Get
            Return m_PaperSource
        End Get
        Set(ByVal value As ReportPaperSource)
            m_PaperSource = value
        End Set
    End Property

    Public Property PaperSourceName() As String Implements IReportSettings.PaperSourceName
        Get
            Return m_PaperSourceName
        End Get
        Set(ByVal value As String)
            m_PaperSourceName = value
        End Set
    End Property

    Public Property PrinterDuplex() As ReportPrinterDuplex Implements IReportSettings.PrinterDuplex
        Get
            Return m_PrinterDuplex
        End Get
        Set(ByVal value As ReportPrinterDuplex)
            m_PrinterDuplex = value
        End Set
    End Property

    ''' <summary>
    ''' Preferred printer: AssignDefaultPrinter keeps it only if the name is among the installed
    ''' printers, otherwise it falls back to the system default; the print command overwrites it
    ''' with the chosen printer just before printing.
    ''' </summary>
    Public Property PrinterName() As String Implements IReportSettings.PrinterName
        Get
            Return m_PrinterName
        End Get
        Set(ByVal value As String)
            m_PrinterName = value
        End Set
    End Property

    ''' <summary>
    ''' A value of zero or less makes the print view model start at one copy; the print command
    ''' refuses counts below one and writes the chosen count back here.
    ''' </summary>
    Public Property ReportCopies() As Integer Implements IReportSettings.ReportCopies
        Get
            Return m_ReportCopies
        End Get
        Set(ByVal value As Integer)
            m_ReportCopies = value
        End Set
    End Property

    ''' <summary>
    ''' The print view model checks with File.Exists that this path exists before preview or print,
    ''' and shows a message and stops when it does not.
    ''' </summary>
    Public Property ReportFileName() As String Implements IReportSettings.ReportFileName
        Get
            Return m_ReportFileName
        End Get
        Set(ByVal value As String)
            m_ReportFileName = value
        End Set
    End Property

    Public Property ThrowErrors() As Boolean Implements IReportSettings.ThrowErrors
        Get
            Return m_ThrowErrors
        End Get
        Set(ByVal value As Boolean)
            m_ThrowErrors = value
        End Set
    End Property

    Public Property DataSource() As IReportDataSource Implements IReportSettings.DataSource
        Get
            Return m_DataSource
        End Get
        Set(ByVal value As IReportDataSource)
            m_DataSource = value
        End Set
    End Property

    ''' <summary>
    ''' No setter, so the collection built in the constructor is never Nothing and stays the same
    ''' instance; add or remove fields on it.
    ''' </summary>
    Public ReadOnly Property Parameters() As Collection(Of IReportField) Implements IReportSettings.Parameters
        Get
            Return m_Parameters
        End Get
    End Property

    Public ReadOnly Property ExtraFields() As Collection(Of IReportField) Implements IReportSettings.ExtraFields
        Get
            Return m_ExtraFields
        End Get
    End Property

    Public ReadOnly Property SortFields() As Collection(Of IReportField) Implements IReportSettings.SortFields
        Get
            Return m_SortFields
        End Get
    End Property

    Public Property DisplayGroupTree() As Boolean Implements IReportSettings.DisplayGroupTree
        Get
            Return m_DisplayGroupTree
        End Get
        Set(ByVal value As Boolean)
            m_DisplayGroupTree = value
        End Set
    End Property

    Public Property EnableDrillDown() As Boolean Implements IReportSettings.EnableDrillDown
        Get
            Return m_EnableDrillDown
        End Get
        Set(ByVal value As Boolean)
            m_EnableDrillDown = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the field collections this one has a setter, so it can be replaced, including with
    ''' Nothing.
    ''' </summary>
    Public Property RecordSelectionFormula() As Dictionary(Of String, String) Implements IReportSettings.RecordSelectionFormula
        Get
            Return m_RecordSelectionFormula
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            m_RecordSelectionFormula = value
        End Set
    End Property

    Public Sub New()
        m_Parameters = New Collection(Of IReportField)
        m_ExtraFields = New Collection(Of IReportField)
        m_SortFields = New Collection(Of IReportField)

        ' ThrowErrors and DisplayGroupTree start on and EnableDrillDown off; every other field
        ' keeps its type default, so ReportCopies starts at zero and PrinterName, ReportTitle and
        ' DataSource at Nothing.
        ThrowErrors = True
        DisplayGroupTree = True
        EnableDrillDown = False
        RecordSelectionFormula = New Dictionary(Of String, String)
    End Sub
End Class
