' Declares the contracts shared by the report logic and its views: bindable objects, commands and
' logic actions, the report-print logic surface, report providers with their settings, fields and
' data sources, report windows, and the enums those members use. ReportPrintBaseLogic implements
' ILogicReportPrint and drives an IReportProvider by filling its IReportSettings with IReportField
' entries and a data source. The System.Windows import serves the Window type of IWinSimple.Owner.
Imports System.Windows

Public Interface IBindableObject
    Sub RaisePropertyChanged(propertyName As String)
    Property IsPropertyChangedEventEnabled As Boolean
End Interface

Public Interface ICommandAncestor
    Inherits System.Windows.Input.ICommand
    Sub OnCanExecuteChanged()
End Interface

''' <summary>
''' Contract for the Print, Consolida and Refresh actions that ReportPrintBaseLogic exposes. Execute
''' returns Object: for the base print action that is a boxed Boolean, and for the base Consolida
''' and Refresh actions it is Nothing.
''' </summary>
Public Interface ILogicAction
    Event ActionStatusChanged As EventHandler
    Sub OnActionStatusChanged()
    Function CanExecute(parameter As Object) As Boolean
    Function IsVisible(parameter As Object) As Boolean
    Function Execute(parameter As Object) As Object
End Interface

''' <summary>
''' In ReportPrintBaseLogic, RefreshReportData rebuilds the provider's settings and data source from
''' the logic's current properties.
''' </summary>
Public Interface ILogicReport
    ReadOnly Property ReportProvider As IReportProvider
    Sub RefreshReportData(parameter As Object)
End Interface

''' <summary>
''' Adds IDisposable. Disposing the base implementation calls DisposeReport on its provider and
''' drops its action dictionary.
''' </summary>
Public Interface ILogicReportPrint
    Inherits ILogicReport, IDisposable
    ReadOnly Property ActionPrint As ILogicAction
    ReadOnly Property ActionConsolida As ILogicAction
    ReadOnly Property ActionRefresh As ILogicAction
    Property TipoStampaSelOrd As eSelOrdType
    Property QueryMode As eQueryMode
    Property PrintDate As Date
    Property PrinterName As String
    Property ReportTitle As String
    Property ReportDomain As String
    Property FunctionId As String
    Property ClausolaWhere As String
    Property ClausolaOrderBy As String
    Property HelpId As String
    Property DisplayGroupTree As Boolean
    Property EnableDrillDown As Boolean
    ''' <summary>
    ''' In the base implementation any positive TestConsolida enables ActionConsolida, and assigning
    ''' FunctionId resets it to 0.
    ''' </summary>
    Property TestConsolida As Integer
    Property StatusMessage As String
    Property SelOrdIsEnabled As Boolean
End Interface

''' <summary>
''' Three sub-interfaces extend it: one with named DataSets, one with connection fields, and one
''' with named enumerables.
''' </summary>
Public Interface IReportDataSource
    ReadOnly Property DataSourceType As ReportDataSourceType
End Interface

Public Interface IReportDataSourceDataSet
    Inherits IReportDataSource
    ReadOnly Property Sources As Dictionary(Of String, DataSet)
End Interface

Public Interface IReportDataSourceDatabase
    Inherits IReportDataSource
    Property Username As String
    Property Password As String
    Property Server As String
    Property Database As String
End Interface

Public Interface IReportDataSourceList
    Inherits IReportDataSource
    ReadOnly Property Sources As Dictionary(Of String, IEnumerable)
End Interface

''' <summary>
''' In the base logic, Parameter carries a sort direction such as "ASC" for sort fields.
''' ReportToLink is filled only by the overloads that take strReportToLink.
''' </summary>
Public Interface IReportField
    Property Name As String
    Property ReportToLink As String
    Property Value As Object
    Property Type As ReportFieldType
    Property Parameter As Object
End Interface

''' <summary>
''' ReportPrintBaseLogic uses VerifyParameters to decide which parameters are kept and
''' VerifySubreports to pick the header subreport. It calls ClearReport before refilling settings
''' and DisposeReport when it is disposed.
''' </summary>
Public Interface IReportProvider
    Property ReportSettings As IReportSettings
    Sub InizializeReport()
    Function VerifyParameters(field As IReportField) As Boolean
    Function VerifySubreports(subRepName As String) As Boolean
    Sub PrintReport(booCollate As Boolean, intPageStart As Integer, intPageEnd As Integer)
    Sub ExportReport(strFileName As String, enuExportFormat As enuExportFormatType)
    Sub ClearReport()
    Function GetLastPageNumber() As Integer
    Sub DisposeReport()
End Interface

''' <summary>
''' Parameters, ExtraFields and SortFields are read-only properties, so the base logic empties and
''' refills the same collections on each run rather than replacing them.
''' </summary>
Public Interface IReportSettings
    Property ReportTitle As String
    Property BackgroundFileName As String
    Property BackgroundReportName As String
    Property PageContentHeight As Integer
    Property PageContentWidth As Integer
    Property PageMargins As ReportPageMargins
    Property PaperOrientation As ReportPaperOrientation
    Property PaperSize As ReportPaperSize
    Property PaperSource As ReportPaperSource
    Property PaperSourceName As String
    Property PrinterDuplex As ReportPrinterDuplex
    Property PrinterName As String
    Property ReportCopies As Integer
    Property ReportFileName As String
    Property ThrowErrors As Boolean
    Property DataSource As IReportDataSource
    ReadOnly Property Parameters As System.Collections.ObjectModel.Collection(Of IReportField)
    ReadOnly Property ExtraFields As System.Collections.ObjectModel.Collection(Of IReportField)
    ReadOnly Property SortFields As System.Collections.ObjectModel.Collection(Of IReportField)
    Property DisplayGroupTree As Boolean
    Property EnableDrillDown As Boolean
    Property RecordSelectionFormula As Dictionary(Of String, String)
End Interface

''' <summary>
''' Adds ShowReport on top of IWinSimple's Owner and Close, taking the provider to display and a
''' modal flag.
''' </summary>
Public Interface IWinReport
    Inherits IWinSimple
    Sub ShowReport(reportProvider As IReportProvider, modal As Boolean)
End Interface

Public Interface IWinSimple
    Property Owner As Window
    Sub Close()
End Interface

Public Enum ReportDataSourceType
    None = 0
    MemoryList = 1
    DataSet = 2
    DatabaseData = 3
End Enum

''' <summary>
''' Values are explicit: codes 0 to 8 are consecutive and GenericError stands apart at 999.
''' </summary>
Public Enum ReportExceptionType
    Ok = 0
    ReportFileNotFound = 1
    LoginFailed = 2
    DatabaseConnecionFailed = 3
    InexistentMethod = 4
    DeleteTempFileFailed = 5
    ReportImageError = 6
    AssignDataSourceFailed = 7
    AssignParameterFailed = 8
    GenericError = 999
End Enum

''' <summary>
''' The base logic tags FontSize with FIELD_NUMBER even though its value is the string "8".
''' FIELD_STRING is 0, the enum's default value.
''' </summary>
Public Enum ReportFieldType
    FIELD_STRING = 0
    FIELD_NUMBER = 1
    FIELD_LIST = 2
End Enum

Public Enum ReportPaperOrientation
    DefaultPaperOrientation = 0
    Portrait = 1
    Landscape = 2
End Enum

Public Enum ReportPaperSize
    DefaultPaperSize = 0
    PaperLetter = 1
    PaperLetterSmall = 2
    PaperTabloid = 3
    PaperLedger = 4
    PaperLegal = 5
    PaperStatement = 6
    PaperExecutive = 7
    PaperA3 = 8
    PaperA4 = 9
    PaperA4Small = 10
    PaperA5 = 11
    PaperB4 = 12
    PaperB5 = 13
    PaperFolio = 14
    PaperQuarto = 15
    Paper10x14 = 16
    Paper11x17 = 17
    PaperNote = 18
    PaperEnvelope9 = 19
    PaperEnvelope10 = 20
    PaperEnvelope11 = 21
    PaperEnvelope12 = 22
    PaperEnvelope14 = 23
    PaperCsheet = 24
    PaperDsheet = 25
    PaperEsheet = 26
    PaperEnvelopeDL = 27
    PaperEnvelopeC5 = 28
    PaperEnvelopeC3 = 29
    PaperEnvelopeC4 = 30
    PaperEnvelopeC6 = 31
    PaperEnvelopeC65 = 32
    PaperEnvelopeB4 = 33
    PaperEnvelopeB5 = 34
    PaperEnvelopeB6 = 35
    PaperEnvelopeItaly = 36
    PaperEnvelopeMonarch = 37
    PaperEnvelopePersonal = 38
    PaperFanfoldUS = 39
    PaperFanfoldStdGerman = 40
    PaperFanfoldLegalGerman = 41
End Enum

''' <summary>
''' Numbering jumps from 11 to 14, so casting 12 or 13 to this enum gives a value with no name.
''' </summary>
Public Enum ReportPaperSource
    Upper = 1
    Lower = 2
    Middle = 3
    Manual = 4
    Envelope = 5
    EnvManual = 6
    Auto = 7
    Tractor = 8
    SmallFmt = 9
    LargeFmt = 10
    LargeCapacity = 11
    Cassette = 14
    FormSource = 15
End Enum

Public Enum ReportPrinterDuplex
    [Default] = 0
    Simplex = 1
    Vertical = 2
    Horizontal = 3
End Enum

Public Enum enuExportFormatType
    NoFormat = 0
    CrystalReport = 1
    RichText = 2
    WordForWindows = 3
    Excel = 4
    PortableDocFormat = 5
    HTML32 = 6
    HTML40 = 7
    ExcelRecord = 8
End Enum
