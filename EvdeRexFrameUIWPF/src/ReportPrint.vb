' Supplies a WPF value converter between values and integer text, plus a generic base logic class
' that fills an IReportProvider's settings and data source from its own properties. Construction
' sets defaults, builds the Print, Consolida and Refresh actions and picks the provider. Printing
' or RefreshReportData then rebuilds the settings: old fields are cleared, then title, file name,
' printer and view flags are copied and parameters and 36 extra fields are added. Items of type T
' are then pulled from an overridable method into a list source. Derived classes customise each
' step through the Overridable On... hooks, and Dispose releases the provider's report and the
' actions.
Imports System.Windows
#Region "Enums"
Public Enum eQueryMode
    NONE = 0
    SQL = 1
    HQL = 2
End Enum

Public Enum eSelOrdType
    NO = 0
    YES = 1
    SEPARATE = 2
End Enum

''' <summary>
''' Bound values go to the view as text and come back as Integer, with 0 for anything that cannot be
''' read.
''' </summary>
Public Class StringToCopiesConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Null passes through unchanged; any other value, for example the Integer 3, becomes "3".
        If value Is Nothing Then
            Return value
        End If
        Return value.ToString()
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If value Is Nothing Then
            Return 0
        End If
        ' Only a String is parsed: TryCast yields Nothing for any other type, so a boxed number
        ' also returns 0 here. Integer.TryParse accepts surrounding spaces and a sign, so " 3 "
        ' gives 3 and "-2" gives -2, while "abc" or "3.5" give 0.
        If String.IsNullOrEmpty(TryCast(value, String)) Then
            Return 0
        End If
        Dim copies As Integer
        Return If(Integer.TryParse(value.ToString(), copies), copies, 0)
    End Function
End Class

#End Region

#Region "LogicPrintBase"
''' <summary>
''' Classe base astratta
''' La generic sostituisce il tipo oggetto da modificare 
''' </summary>
Public Class ReportPrintBaseLogic(Of T)
    Inherits LogicAncestor
    Implements ILogicReportPrint

#Region "Proprieta'"

#Region "ILogicAction"
    ''' <summary>
    ''' The three action getters read the dictionary built in the constructor. OnDispose sets that
    ''' dictionary to Nothing, so these getters must not be used after Dispose.
    ''' </summary>
    Public ReadOnly Property ActionPrint As ILogicAction Implements ILogicReportPrint.ActionPrint
        Get
            Return _actions(ACTION_PRINT)
        End Get
    End Property

    Public ReadOnly Property ActionConsolida As ILogicAction Implements ILogicReportPrint.ActionConsolida
        Get
            Return _actions(ACTION_CONSOLIDA)
        End Get
    End Property

    Public ReadOnly Property ActionRefresh As ILogicAction Implements ILogicReportPrint.ActionRefresh
        Get
            Return _actions(ACTION_REFRESH)
        End Get
    End Property

#End Region

#Region "Property"

#Region "Key dell'oggetto, proprieta' che identificano la lista/ maintenance selezionato"

    ''' <summary>
    ''' Fixed context string, the same for every instance, unlike FatherContext which the
    ''' constructor takes from the caller.
    ''' </summary>
    Public ReadOnly Property OwnContext As String
        Get
            Return "LogicPrint"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Provider dei report, implementa l' interfaccia
    ''' </summary>
    Public ReadOnly Property ReportProvider As IReportProvider Implements ILogicReport.ReportProvider
        Get
            ' Set by OnAssignReportProvider during construction. Both print paths and every Assign
            ' helper return early when it is Nothing.
            Return m_ReportProvider
        End Get
    End Property
    ''' <summary>
    ''' The constructor does not set it, so it keeps Date's default value until a caller assigns it.
    ''' OnAssignReportExtraFields sends only its date part, formatted as a short date in the current
    ''' culture.
    ''' </summary>
    Public Property PrintDate As Date Implements ILogicReportPrint.PrintDate
        Get
            Return m_PrintDate
        End Get
        Set(value As Date)
            m_PrintDate = value
        End Set
    End Property
    ''' <summary>
    ''' Empty by default. OnAssignReportSettings copies it into the settings only when it is
    ''' non-empty, leaving the settings' PrinterName as it was otherwise.
    ''' </summary>
    Public Property PrinterName As String Implements ILogicReportPrint.PrinterName
        Get
            Return m_PrinterName
        End Get
        Set(value As String)
            m_PrinterName = value
        End Set
    End Property
    ''' <summary>
    ''' Sent to the report as its enum name: YES becomes the TestStampaSel value "YES".
    ''' </summary>
    Public Property TipoStampaSelOrd As eSelOrdType Implements ILogicReportPrint.TipoStampaSelOrd
        Get
            Return m_TipoStampaSelOrd
        End Get
        Set(value As eSelOrdType)
            m_TipoStampaSelOrd = value
        End Set
    End Property
    Public Property SelOrdIsEnabled As Boolean Implements ILogicReportPrint.SelOrdIsEnabled
        Get
            Return m_SelOrdIsEnabled
        End Get
        Set(value As Boolean)
            m_SelOrdIsEnabled = value
        End Set
    End Property
    Public Property ReportDomain As String Implements ILogicReportPrint.ReportDomain
        Get
            Return _reportDomain
        End Get
        Set(value As String)
            _reportDomain = value
        End Set
    End Property
    Public Property FunctionId As String Implements ILogicReportPrint.FunctionId
        Get
            Return _functionId
        End Get
        Set(value As String)
            ' Assigning a function id resets the title, help id, sort mode, consolidation flag and
            ' both view flags, and points ReportDomain at the same id. Set FunctionId first and
            ' customise those properties afterwards, or this reset wipes them.
            _functionId = value
            ReportTitle = String.Empty
            HelpId = String.Empty
            TipoOrdinamenti = 0
            TestConsolida = 0
            DisplayGroupTree = True
            EnableDrillDown = False
            ReportDomain = _functionId
        End Set
    End Property
    Public Property ReportTitle As String Implements ILogicReportPrint.ReportTitle
        Get
            Return m_ReportTitle
        End Get
        Set(value As String)
            m_ReportTitle = value
        End Set
    End Property
    ''' <summary>
    ''' OnAssignReportSettings overwrites it with ReportTitle on each run and then sends it as the
    ''' Intestazione extra field. A value set directly is lost on the next run unless an override of
    ''' OnAssignReportParameters, which runs between the copy and its use, sets it again.
    ''' </summary>
    Public Property ReportIntestazione As String
        Get
            Return m_ReportIntestazione
        End Get
        Set(value As String)
            m_ReportIntestazione = value
        End Set
    End Property
    Public Property QueryMode As eQueryMode Implements ILogicReportPrint.QueryMode
        Get
            Return m_QueryMode
        End Get
        Set(value As eQueryMode)
            m_QueryMode = value
        End Set
    End Property
    Public Property ClausolaWhere As String Implements ILogicReportPrint.ClausolaWhere
        Get
            Return m_ClausolaWhere
        End Get
        Set(value As String)
            m_ClausolaWhere = value
        End Set
    End Property
    Public Property ClausolaOrderBy As String Implements ILogicReportPrint.ClausolaOrderBy
        Get
            Return m_ClausolaOrderBy
        End Get
        Set(value As String)
            m_ClausolaOrderBy = value
        End Set
    End Property
    Public Property HelpId As String Implements ILogicReportPrint.HelpId
        Get
            Return m_HelpId
        End Get
        Set(value As String)
            m_HelpId = value
        End Set
    End Property
    ''' <summary>
    ''' Only the value 3 makes BuildSQLQuery and BuildHQLQuery add ORDER BY. Any other value,
    ''' including the 0 set by FunctionId, leaves it out.
    ''' </summary>
    Public Property TipoOrdinamenti As Integer
        Get
            Return m_TipoOrdinamenti
        End Get
        Set(value As Integer)
            m_TipoOrdinamenti = value
        End Set
    End Property
    ''' <summary>
    ''' Any positive value enables the Consolida action; 0 or a negative value keeps it disabled.
    ''' </summary>
    Public Property TestConsolida As Integer Implements ILogicReportPrint.TestConsolida
        Get
            Return m_TestConsolida
        End Get
        Set(value As Integer)
            m_TestConsolida = value
        End Set
    End Property
    Public Property DisplayGroupTree As Boolean Implements ILogicReportPrint.DisplayGroupTree
        Get
            Return m_DisplayGroupTree
        End Get
        Set(value As Boolean)
            m_DisplayGroupTree = value
        End Set
    End Property
    Public Property EnableDrillDown As Boolean Implements ILogicReportPrint.EnableDrillDown
        Get
            Return m_EnableDrillDown
        End Get
        Set(value As Boolean)
            m_EnableDrillDown = value
        End Set
    End Property

    ''' <summary>
    ''' Property name passed to RaisePropertyChanged; it must match the property name exactly for
    ''' WPF bindings to pick up the change.
    ''' </summary>
    Private Shared PROP_StatusMessage As String = "StatusMessage"
    Private _statusMessage As String
    Public Property StatusMessage As String Implements ILogicReportPrint.StatusMessage
        Get
            Return _statusMessage
        End Get
        Set(value As String)
            ' This is the only setter in this class that calls RaisePropertyChanged, so changing
            ' any other property gives no notification from this class.
            _statusMessage = value
            RaisePropertyChanged(PROP_StatusMessage)
        End Set
    End Property

    Public Property OnAfterAssignSelezioneMaintenanceLogic As Action
        Get
            Return m_OnAfterAssignSelezioneMaintenanceLogic
        End Get
        Set(value As Action)
            m_OnAfterAssignSelezioneMaintenanceLogic = value
        End Set
    End Property

#End Region

#End Region

#Region "Action"

#Region "Dispose"

    ''' <summary>
    ''' Runs only from an explicit Dispose and at most once. It releases the provider's report, then
    ''' empties and drops the action dictionary before calling the base hook.
    ''' </summary>
    Protected Overrides Sub OnDispose()
        If ReportProvider IsNot Nothing Then ReportProvider.DisposeReport()
        If _actions IsNot Nothing Then
            _actions.Clear()
            _actions = Nothing
        End If
        MyBase.OnDispose()
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Keyed by the three ACTION_ constants below. The constructor fills it and the Action
    ''' properties read it.
    ''' </summary>
    Private _actions As Dictionary(Of String, ILogicAction)
    Private Const ACTION_PRINT As String = "Print"
    Private Const ACTION_CONSOLIDA As String = "Consolida"
    Private Const ACTION_REFRESH As String = "Refresh"
    ''' <summary>
    ''' Title assigned by the constructor; setting FunctionId later replaces it with an empty
    ''' string.
    ''' </summary>
    Private DEFAULT_REPORT_TITLE As String = "Print"
    ''' <summary>
    ''' Last list source handed to the provider. OnAssignReportDataSource empties its Sources before
    ''' replacing it with a new instance.
    ''' </summary>
    Protected reportSourceList As ReportDataSourceList
    Protected m_ReportProvider As IReportProvider
    Protected m_PrintDate As Date
    Protected m_PrinterName As String
    Protected m_HelpId As String
    Protected m_QueryMode As eQueryMode
    Protected m_ClausolaWhere As String
    Protected m_ClausolaOrderBy As String
    Protected m_TipoOrdinamenti As Integer
    Protected m_TestConsolida As Integer
    Protected m_ReportTitle As String
    Protected m_ReportIntestazione As String
    Protected m_DisplayGroupTree As Boolean
    Protected m_EnableDrillDown As Boolean
    Protected m_TipoStampaSelOrd As eSelOrdType
    Protected m_OnAfterAssignSelezioneMaintenanceLogic As Action
    Protected m_SelOrdIsEnabled As Boolean
    Protected _reportDomain As String
    Protected _functionId As String

    ''' <summary>
    ''' Order matters: defaults first, then the actions, then the provider. OnAssignReportProvider
    ''' is overridable and called here, so a derived override runs before the derived constructor's
    ''' own body and cannot rely on fields set there.
    ''' </summary>
    Public Sub New(fatherContext As String)
        Me.FatherContext = fatherContext
        PrinterName = String.Empty
        ReportTitle = DEFAULT_REPORT_TITLE
        ClausolaWhere = String.Empty
        ClausolaOrderBy = String.Empty
        StatusMessage = String.Empty
        _actions = New Dictionary(Of String, ILogicAction)
        _actions(ACTION_PRINT) = New LogicActionRelay(AddressOf actionPrintExecute, AddressOf actionPrintCanExecute)
        _actions(ACTION_CONSOLIDA) = New LogicActionRelay(AddressOf actionConsolidaExecute, AddressOf actionConsolidaCanExecute)
        _actions(ACTION_REFRESH) = New LogicActionRelay(AddressOf actionRefreshExecute, AddressOf actionRefreshCanExecute)
        OnAssignReportProvider()
    End Sub

#Region "ILogicReportPrintBase"

#Region "Metodi virtual"

    ''' <summary>
    ''' Default provider. An override may supply another IReportProvider, or Nothing, in which case
    ''' print returns False and the Assign helpers do nothing.
    ''' </summary>
    Protected Overridable Sub OnAssignReportProvider()
        m_ReportProvider = New CrystalReportProvider

    End Sub

    Protected Overridable Sub OnAssignReportSettings()
        If ReportProvider Is Nothing Then Return
        ' Existing settings are reused, but their three field collections are emptied, so a second
        ' run does not add every parameter, extra field and sort field again.
        If ReportProvider.ReportSettings Is Nothing Then
            ReportProvider.ReportSettings = New ReportSettings()
        Else
            ReportProvider.ReportSettings.Parameters.Clear()
            ReportProvider.ReportSettings.ExtraFields.Clear()
            ReportProvider.ReportSettings.SortFields.Clear()
        End If
        ReportProvider.ClearReport()
        ReportProvider.ReportSettings.DisplayGroupTree = DisplayGroupTree
        ReportProvider.ReportSettings.EnableDrillDown = EnableDrillDown
        ReportProvider.ReportSettings.ReportTitle = ReportTitle
        ReportIntestazione = ReportTitle
        ' GetReportName yields an empty string when OnAssignReportName is not overridden.
        ReportProvider.ReportSettings.ReportFileName = GetReportName()
        If Not String.IsNullOrEmpty(PrinterName) Then ReportProvider.ReportSettings.PrinterName = PrinterName
        ' Parameters come before extra fields, and both hooks add to the collections just emptied
        ' above.
        OnAssignReportParameters()
        OnAssignReportExtraFields()
    End Sub

    ''' <summary>
    ''' Empty hook for overrides to call AssignParameter. Values are kept only for names the
    ''' provider's VerifyParameters accepts.
    ''' </summary>
    Protected Overridable Sub OnAssignReportParameters()

    End Sub

    ''' <summary>
    ''' Adds 36 extra fields on every run: five fixed ones, StringaSelezioni1 to 15,
    ''' StringaOrdinamenti1 to 15, and Intestazione last.
    ''' </summary>
    Protected Overridable Sub OnAssignReportExtraFields()
        Dim sDataStampa As String = "DataStampa"
        Dim sUtente As String = "Utente"
        Dim sTestStampaSel As String = "TestStampaSel"
        Dim sFontFamily As String = "FontFamily"
        Dim sFontSize As String = "FontSize"
        Dim sStringaSelezioni As String = "StringaSelezioni"
        Dim iContatoreStringhe As Integer
        Dim lstStringheSelezione As IList(Of String)
        Dim sStringaSele As String
        Dim sStringaOrdinamenti As String = "StringaOrdinamenti"
        Dim sIntestazione As String = "Intestazione"
        '-- campo di testata, come la data (PrintDate per essere settato correttamente)
        AssignExtraField(sDataStampa, PrintDate.Date.ToShortDateString)
        ' The base class always sends Utente empty.
        AssignExtraField(sUtente, String.Empty)
        AssignExtraField(sTestStampaSel, TipoStampaSelOrd.ToString)
        ' Font values go as text with an explicit type, so FontSize is the string "8" tagged
        ' FIELD_NUMBER.
        AssignExtraField(sFontFamily, "Segoe UI", ReportFieldType.FIELD_STRING)
        AssignExtraField(sFontSize, "8", ReportFieldType.FIELD_NUMBER)

        ' String.Format("{0}1", "StringaSelezioni") gives "StringaSelezioni1", and so on up to 15;
        ' the ordering names below follow the same pattern.
        Dim arrSelezioni() As String = {
            String.Format("{0}1", sStringaSelezioni),
            String.Format("{0}2", sStringaSelezioni),
            String.Format("{0}3", sStringaSelezioni),
            String.Format("{0}4", sStringaSelezioni),
            String.Format("{0}5", sStringaSelezioni),
            String.Format("{0}6", sStringaSelezioni),
            String.Format("{0}7", sStringaSelezioni),
            String.Format("{0}8", sStringaSelezioni),
            String.Format("{0}9", sStringaSelezioni),
            String.Format("{0}10", sStringaSelezioni),
            String.Format("{0}11", sStringaSelezioni),
            String.Format("{0}12", sStringaSelezioni),
            String.Format("{0}13", sStringaSelezioni),
            String.Format("{0}14", sStringaSelezioni),
            String.Format("{0}15", sStringaSelezioni)}

        iContatoreStringhe = 0
        lstStringheSelezione = New List(Of String)
        For Each sStringaSele In arrSelezioni
            Dim sSelStringa As String = String.Empty
            If lstStringheSelezione.Count > iContatoreStringhe Then
                iContatoreStringhe += 1
                sSelStringa = lstStringheSelezione(iContatoreStringhe)
            End If
            AssignExtraField(sStringaSele, sSelStringa)
        Next

        Dim arrOrd() As String = {
                String.Format("{0}1", sStringaOrdinamenti),
                String.Format("{0}2", sStringaOrdinamenti),
                String.Format("{0}3", sStringaOrdinamenti),
                String.Format("{0}4", sStringaOrdinamenti),
                String.Format("{0}5", sStringaOrdinamenti),
                String.Format("{0}6", sStringaOrdinamenti),
                String.Format("{0}7", sStringaOrdinamenti),
                String.Format("{0}8", sStringaOrdinamenti),
                String.Format("{0}9", sStringaOrdinamenti),
                String.Format("{0}10", sStringaOrdinamenti),
                String.Format("{0}11", sStringaOrdinamenti),
                String.Format("{0}12", sStringaOrdinamenti),
                String.Format("{0}13", sStringaOrdinamenti),
                String.Format("{0}14", sStringaOrdinamenti),
                String.Format("{0}15", sStringaOrdinamenti)}
        iContatoreStringhe = 0
        For Each sStringaSele In arrOrd
            Dim sSelStringa As String = String.Empty
            AssignExtraField(sStringaSele, sSelStringa)
        Next

        AssignExtraField(sIntestazione, ReportIntestazione)
    End Sub

    Protected Overridable Function OnAssignReportDataSource(parameter As Object) As IReportDataSource
        ' Nothing and an empty list are treated alike: the user gets a message box and the method
        ' returns Nothing, so no source is built.
        Dim lstItems As IList(Of T) = OnAssignListToPrint()
        If lstItems Is Nothing Then lstItems = New List(Of T)
        If lstItems.Count = 0 Then
            MsgBox("Non e' stato selezionato nessun dato.")
            Return Nothing
        End If
        ' Empties the previous source's dictionary before a new instance replaces it.
        If reportSourceList IsNot Nothing Then reportSourceList.Sources.Clear()
        reportSourceList = New ReportDataSourceList
        ' The items are registered under the shared ReportSettings.DefaultDataReport key, which is
        ' the only entry the base class adds.
        reportSourceList.Sources.Add(ReportSettings.DefaultDataReport, lstItems)
        GetHeaderSubreportName()
        Return reportSourceList
    End Function

    ''' <summary>
    ''' The base returns Nothing, which OnAssignReportDataSource treats as an empty list; derived
    ''' classes return the items of type T to print.
    ''' </summary>
    Protected Overridable Function OnAssignListToPrint() As IList(Of T)
        Return Nothing
    End Function

    Protected Overridable Function OnAssingSourceTargetName() As String
        Return String.Empty
    End Function

    Protected Overridable Function OnAssignReportName() As String
        Return String.Empty
    End Function

    Protected Overridable Sub OnAssignSelezioneMaintenanceLogic()

    End Sub

    ''' <summary>
    ''' Last chance to replace or wrap the source. When called from RefreshReportData it can receive
    ''' Nothing if no items were found.
    ''' </summary>
    Protected Overridable Function OnBeforeAssignDataSource(source As IReportDataSource) As IReportDataSource
        Return source
    End Function

    ''' <summary>
    ''' Clauses are appended as given, without quoting. For example, tabella "Clienti", where "Id
    ''' &gt; 5", order "Nome" and TipoOrdinamenti 3 give "select * from Clienti WHERE Id &gt; 5
    ''' ORDER BY Nome". With TipoOrdinamenti 0 the ORDER BY part is dropped.
    ''' </summary>
    Protected Overridable Function BuildSQLQuery(tabella As String, clausolaWhere As String, clausolaOrderBy As String) As String
        Dim selectSQL As String = String.Empty
        If Not String.IsNullOrEmpty(clausolaWhere) Then selectSQL &= " WHERE " & clausolaWhere
        If TipoOrdinamenti = 3 AndAlso Not String.IsNullOrEmpty(clausolaOrderBy) Then selectSQL &= " ORDER BY " & clausolaOrderBy
        Return String.Format("select * from {0}{1}", tabella, selectSQL)
    End Function

    ''' <summary>
    ''' Same rules as BuildSQLQuery but in entity form: entita "Cliente" with where "Id &gt; 5"
    ''' gives "from Cliente WHERE Id &gt; 5".
    ''' </summary>
    Protected Overridable Function BuildHQLQuery(entita As String, clausolaWhere As String, clausolaOrderBy As String) As String
        Dim selectSQL As String = String.Empty
        If Not String.IsNullOrEmpty(clausolaWhere) Then selectSQL &= " WHERE " & clausolaWhere
        If TipoOrdinamenti = 3 AndAlso Not String.IsNullOrEmpty(clausolaOrderBy) Then selectSQL &= " ORDER BY " & clausolaOrderBy
        Return String.Format("from {0}{1}", entita, selectSQL)
    End Function

    ''' <summary>
    ''' Returning False stops actionPrintExecute before any settings are touched, and that action
    ''' then returns False.
    ''' </summary>
    Protected Overridable Function OnBeforeActionPrint() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' actionPrintExecute ignores its result.
    ''' </summary>
    Protected Overridable Function OnAfterActionPrint() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Unlike the print action, this skips the before and after hooks and assigns the data source
    ''' even when it is Nothing, so an empty list leaves the provider with no source.
    ''' </summary>
    Public Overridable Sub RefreshReportData(parameter As Object) Implements ILogicReport.RefreshReportData
        If ReportProvider Is Nothing Then Return
        OnAssignReportSettings()
        Dim dataSource As IReportDataSource = OnAssignReportDataSource(parameter)
        dataSource = OnBeforeAssignDataSource(dataSource)
        ReportProvider.ReportSettings.DataSource = dataSource
    End Sub

#End Region

#Region "Methodi di assegnazione"

    ''' <summary>
    ''' A parameter is kept only when VerifyParameters accepts it; otherwise the value is dropped
    ''' without error. ReportSettings must already exist, which OnAssignReportSettings ensures
    ''' before calling OnAssignReportParameters.
    ''' </summary>
    Protected Sub AssignParameter(par_name As String, value As Object)
        If ReportProvider Is Nothing Then Return
        Dim field As New ReportField(par_name)
        If ReportProvider.VerifyParameters(field) Then
            field.Value = value
            ReportProvider.ReportSettings.Parameters.Add(field)
        End If
    End Sub

    ''' <summary>
    ''' Same check as above, and the field also records strReportToLink in ReportToLink.
    ''' </summary>
    Protected Sub AssignParameter(strReportToLink As String, par_name As String, value As Object)
        If ReportProvider Is Nothing Then Return
        Dim field As New ReportField(par_name)
        If ReportProvider.VerifyParameters(field) Then
            field.Value = value
            field.ReportToLink = strReportToLink
            ReportProvider.ReportSettings.Parameters.Add(field)
        End If
    End Sub

    ''' <summary>
    ''' Extra fields skip the VerifyParameters check that parameters go through, so every call adds
    ''' one entry.
    ''' </summary>
    Protected Sub AssignExtraField(field_name As String, value As Object)
        If ReportProvider Is Nothing Then Return
        Dim field As New ReportField(field_name)
        field.Value = value
        ReportProvider.ReportSettings.ExtraFields.Add(field)
    End Sub

    Protected Sub AssignExtraField(field_name As String, value As Object, type As ReportFieldType)
        If ReportProvider Is Nothing Then Return
        Dim field As New ReportField(field_name)
        field.Value = value
        field.Type = type
        ReportProvider.ReportSettings.ExtraFields.Add(field)
    End Sub

    Protected Sub AssignExtraField(strReportToLink As String, field_name As String, value As Object, type As ReportFieldType)
        If ReportProvider Is Nothing Then Return
        Dim field As New ReportField(field_name)
        field.Value = value
        field.Type = type
        field.ReportToLink = strReportToLink
        ReportProvider.ReportSettings.ExtraFields.Add(field)
    End Sub

    ''' <summary>
    ''' Ascending by default: the direction string goes in the field's Parameter, "ASC" here.
    ''' </summary>
    Protected Sub AssignSortField(field_name As String)
        AssignSortField(field_name, "ASC")
    End Sub

    Protected Sub AssignSortField(field_name As String, tipoOrd As String)
        If ReportProvider Is Nothing Then Return
        Dim field As New ReportField(field_name)
        field.Parameter = tipoOrd
        ReportProvider.ReportSettings.SortFields.Add(field)
    End Sub

    Protected Sub AssignSortField(strReportToLink As String, field_name As String, tipoOrd As String)
        If ReportProvider Is Nothing Then Return
        Dim field As New ReportField(strReportToLink, field_name, "")
        field.Parameter = tipoOrd
        ReportProvider.ReportSettings.SortFields.Add(field)
    End Sub

#End Region

#Region "Assegnazione corrente"

    ''' <summary>
    ''' A null or empty name from OnAssignReportName becomes String.Empty, so callers never get
    ''' Nothing.
    ''' </summary>
    Protected Overridable Function GetReportName() As String
        Dim repName As String = OnAssignReportName()
        Dim str As String = String.Empty
        If Not String.IsNullOrEmpty(repName) Then
            str = repName
        End If
        Return str
    End Function

    ''' <summary>
    ''' Prefers the horizontal header: if the provider accepts both names, IntestazioneH.rpt wins.
    ''' With neither name accepted, or with no provider, the result is empty.
    ''' </summary>
    Protected Function GetHeaderSubreportName() As String
        Dim str As String = String.Empty
        If ReportProvider IsNot Nothing Then
            Dim testoNomeReportOrizzontale As String = "IntestazioneH.rpt"
            Dim testoNomeReportVerticale As String = "IntestazioneV.rpt"
            If ReportProvider.VerifySubreports(testoNomeReportOrizzontale) Then
                str = testoNomeReportOrizzontale
            ElseIf ReportProvider.VerifySubreports(testoNomeReportVerticale) Then
                str = testoNomeReportVerticale
            End If
        End If
        Return str
    End Function

#End Region


#Region "ILogicAction"

#Region "Default Methods"

#Region "Print"
    ''' <summary>
    ''' Prepares the report by building settings, then a fresh data source. It returns False when
    ''' the before hook vetoes, the provider is missing or no items are found, and True otherwise;
    ''' no PrintReport call happens here.
    ''' </summary>
    Protected Function actionPrintExecute(parameter As Object) As Object
        If OnBeforeActionPrint() = False Then Return False
        If ReportProvider Is Nothing Then Return False
        If ReportProvider.ReportSettings Is Nothing Then ReportProvider.ReportSettings = New ReportSettings
        OnAssignReportSettings()
        ' Cleared before the new source is built, so a run that finds no items does not leave the
        ' previous data attached.
        ReportProvider.ReportSettings.DataSource = Nothing
        Dim dataSource As IReportDataSource = OnAssignReportDataSource(parameter)
        If dataSource Is Nothing Then Return False
        dataSource = OnBeforeAssignDataSource(dataSource)
        ReportProvider.ReportSettings.DataSource = dataSource
        OnAfterActionPrint()
        Return True
    End Function

    ''' <summary>
    ''' Enabled whenever a provider exists.
    ''' </summary>
    Protected Overridable Function actionPrintCanExecute(parameter As Object) As Boolean
        Return ReportProvider IsNot Nothing
    End Function

#End Region

#Region "Consolida"
    ''' <summary>
    ''' The base Consolida does nothing and returns Nothing; whether it is enabled depends on
    ''' TestConsolida.
    ''' </summary>
    Protected Overridable Function actionConsolidaExecute(parameter As Object) As Object
        Return Nothing
    End Function

    Protected Overridable Function actionConsolidaCanExecute(parameter As Object) As Boolean
        Return 0 < TestConsolida
    End Function
#End Region

#Region "Refresh"
    Protected Overridable Function actionRefreshExecute(parameter As Object) As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Refresh is always enabled in the base class, even though its base Execute does nothing.
    ''' </summary>
    Protected Overridable Function actionRefreshCanExecute(parameter As Object) As Boolean
        Return True
    End Function
#End Region

#End Region

#End Region

#End Region

End Class

#End Region
