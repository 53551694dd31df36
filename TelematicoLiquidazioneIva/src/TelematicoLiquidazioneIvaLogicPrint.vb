' Supplies report data, the report file and print settings to ReportPrintBaseLogic. The
' constructor stores the frontispiece and module lists, replacing Nothing with empty lists, along
' with the window title, printer and copy count. The data-source hook registers the frontispiece
' list as the main data and the modules, sorted by ModuloNumero, under a subreport name. The
' settings hook resets or creates the provider settings, then applies the title, parameters,
' copies and printer.
Imports Soltazo.Framework.Stampe.Logic
Imports Soltazo.Telematico.LiquidazioneIva.Framework

Public Class TelematicoLiquidazioneIvaLogicPrint
  Inherits ReportPrintBaseLogic(Of FrontespizioTelematicoIvaPrint)

  Protected _listFrontespizioToPrint As IList(Of FrontespizioTelematicoIvaPrint)
  Protected _listmoduli As IList(Of ModuliTelematicoIvaPrint)
  Private _wintitle As String
  Private _printername As String
  Private _numcopie As Integer

  Public Sub New(ByVal PrmFrontespizio As IList(Of FrontespizioTelematicoIvaPrint), PrmModuli As IList(Of ModuliTelematicoIvaPrint), WindowTitle As String, PrinterName As String, NumCopie As Integer)
    MyBase.New(String.Empty)
    _listFrontespizioToPrint = PrmFrontespizio
    _listmoduli = PrmModuli
    ' Replacing Nothing with empty lists means the later Count check and sort never hit Nothing.
    If _listFrontespizioToPrint Is Nothing Then _listFrontespizioToPrint = New List(Of FrontespizioTelematicoIvaPrint)
    If _listmoduli Is Nothing Then _listmoduli = New List(Of ModuliTelematicoIvaPrint)

    _wintitle = WindowTitle
    _printername = PrinterName
    _numcopie = NumCopie
  End Sub


  Protected Overrides Function OnAssignReportDataSource(parameter As Object) As IReportDataSource
    ' With no frontispiece rows, a warning is shown and Nothing is returned, so no data source is
    ' built.
    If _listFrontespizioToPrint.Count = 0 Then MsgBox("Nessun dato", MsgBoxStyle.Exclamation, "Attenzione") : Return Nothing
    ' The sort replaces the field each time, so modules numbered 3, 1, 2 are passed as 1, 2, 3.
    _listmoduli = (From item In _listmoduli Order By item.ModuloNumero Select item).ToList

    If reportSourceList IsNot Nothing Then
      reportSourceList.Sources.Clear()
    End If

    reportSourceList = New ReportDataSourceList()
    ' Modules go under a key equal to a subreport file name, which must match the subreport used
    ' inside the main report.
    reportSourceList.Sources.Add(ReportSettings.DefaultDataReport, _listFrontespizioToPrint)
    If reportSourceList IsNot Nothing AndAlso _listmoduli IsNot Nothing Then
      reportSourceList.Sources.Add("ModuliLiquidazioneIva.rpt", _listmoduli)
    End If
    Return reportSourceList
  End Function

  Protected Overrides Function OnAssignReportName() As String
    ' The report file is looked up in the application base directory, so it must be deployed
    ' beside the executable.
    Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ComunicazioneModelloLiquidazioneIva.rpt")
  End Function

  Protected Overrides Sub OnAssignReportSettings()
    If ReportProvider IsNot Nothing Then
      If ReportProvider.ReportSettings Is Nothing Then
        ReportProvider.ReportSettings = New ReportSettings
      Else
        ' An existing settings object is reused, but its parameters, extra fields and sorts are
        ' cleared so a previous run's values don't carry over.
        ReportProvider.ReportSettings.Parameters.Clear()
        ReportProvider.ReportSettings.ExtraFields.Clear()
        ReportProvider.ReportSettings.SortFields.Clear()
      End If

      ReportProvider.ClearReport()

      ReportProvider.ReportSettings.DisplayGroupTree = Me.DisplayGroupTree
      ReportProvider.ReportSettings.EnableDrillDown = Me.EnableDrillDown
      ReportProvider.ReportSettings.ReportTitle = Me.ReportTitle
      ' The window title becomes the report heading and is set before OnAssignReportParameters is
      ' called.
      ReportIntestazione = _wintitle
      ReportProvider.ReportSettings.ReportFileName = GetReportName()
      OnAssignReportParameters()
      ' Copies and printer come from the constructor values; if ReportProvider is Nothing, none of
      ' these settings are applied.
      ReportProvider.ReportSettings.ReportCopies = _numcopie
      ReportProvider.ReportSettings.PrinterName = _printername
    End If

  End Sub


End Class
