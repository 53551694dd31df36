''' <summary>
''' The report framework drives CrystalReportProvider as ReportPrintBaseLogic does, on a layout made
''' here, and reads what the provider renders.
''' </summary>
Public Class ReportFrameworkTests

    Public Class Row
        Public Property Codice As String
        Public Property Importo As Double
    End Class

    ''' <summary>A print logic as a program writes one, over a layout with a subreport "Dettagli".</summary>
    Private Class RowsPrint
        Inherits ReportPrintBaseLogic(Of Row)

        Public Rows As New List(Of Row) From {New Row With {.Codice = "A", .Importo = 1}, New Row With {.Codice = "C", .Importo = 3}, New Row With {.Codice = "B", .Importo = 2}}
        Public Details As New List(Of Row) From {New Row With {.Codice = "D1", .Importo = 10}}

        Public Sub New()
            MyBase.New("Tests")
            PrinterName = "TestPrinter" & Guid.NewGuid().ToString("N")
        End Sub

        Protected Overrides Function OnAssignReportName() As String
            Return WriteLayout(
                <Report Name="Righe">
                    <Parameter Name="Anno"/>
                    <Formula Name="Titolo"/>
                    <Formula Name="Totale"/>
                    <Table Name="Row"><Field Name="Codice"/><Field Name="Importo"/></Table>
                    <Subreport Name="Dettagli">
                        <Parameter Name="Sezione"/>
                        <Formula Name="Codici"/>
                    </Subreport>
                </Report>)
        End Function

        Protected Overrides Function OnAssignListToPrint() As IList(Of Row)
            Return Rows
        End Function

        Protected Overrides Sub OnAssignReportParameters()
            AssignParameter("Anno", 2018)
            AssignParameter("Mancante", 1)
            AssignParameter("Dettagli", "Sezione", "B")
            AssignSortField("Codice", "DESC")
        End Sub

        Protected Overrides Sub OnAssignReportExtraFields()
            MyBase.OnAssignReportExtraFields()
            AssignExtraField("Titolo", "L'Aquila", ReportFieldType.FIELD_STRING)
            AssignExtraField("Totale", 1234.5, ReportFieldType.FIELD_NUMBER)
            AssignExtraField("Dettagli", "Codici", "1,2", ReportFieldType.FIELD_LIST)
        End Sub

        Protected Overrides Function OnBeforeAssignDataSource(source As IReportDataSource) As IReportDataSource
            CType(source, IReportDataSourceList).Sources.Add("Dettagli", Details)
            Return source
        End Function
    End Class

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("it-IT")
    End Sub

    Private Shared Function WriteLayout(layout As XElement) As String
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".rpt")
        layout.Save(file)
        Return file
    End Function

    Private Shared Function Export(provider As IReportProvider) As String()
        Dim file = Path.GetTempFileName()
        provider.ExportReport(file, enuExportFormatType.PortableDocFormat)
        Return IO.File.ReadAllLines(file)
    End Function

    <Fact>
    Public Sub PrintActionBindsTheListsParametersFormulasAndSortsOfTheLayout()
        Using logic As New RowsPrint
            Assert.True(CBool(logic.ActionPrint.Execute(Nothing)))
            Dim lines = Export(logic.ReportProvider)

            Assert.Equal({"Report Righe", "Parameter Anno = 2018", "Formula Titolo = 'L''Aquila'", "Formula Totale = 1234.5",
                          "Codice=C; Importo=3", "Codice=B; Importo=2", "Codice=A; Importo=1",
                          "Report Dettagli", "Parameter Sezione = B", "Formula Codici = {1,2}", "Codice=D1; Importo=10"}, lines)
            Assert.DoesNotContain(logic.ReportProvider.ReportSettings.Parameters, Function(p) p.Name = "Mancante")
        End Using
    End Sub

    <Fact>
    Public Sub PrintReportLeavesOneRenderingACopyOnThePrinter()
        Using logic As New RowsPrint
            logic.ActionPrint.Execute(Nothing)
            logic.ReportProvider.ReportSettings.ReportCopies = 2
            logic.ReportProvider.PrintReport(False, 0, 0)

            Dim printed = IO.File.ReadAllLines(Path.Combine(Path.GetTempPath(), logic.PrinterName & ".prn"))
            Assert.Equal(2, printed.Count(Function(l) l = "Report Righe"))
            Assert.Equal(Export(logic.ReportProvider).Concat(Export(logic.ReportProvider)), printed)
        End Using
    End Sub

    <Fact>
    Public Sub AMissingReportFileIsReportFileNotFound()
        Dim provider As New CrystalReportProvider(New ReportSettings With {.ReportFileName = Path.Combine(Path.GetTempPath(), "missing.rpt")})
        Dim ex = Assert.Throws(Of ReportException)(Sub() provider.PrintReport(False, 0, 0))
        Assert.Equal(ReportExceptionType.ReportFileNotFound, ex.ErrorID)
    End Sub

End Class
