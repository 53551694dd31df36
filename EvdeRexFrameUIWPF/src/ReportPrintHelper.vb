''' <summary>
''' Funzioni base di preview e stampa del report
''' </summary>
Public Class ReportPrintHelper

    ''' <summary>
    ''' Effettua la stampa dei report indicati.
    ''' </summary>
    ''' <param name="logicList">Report da stampare.</param>
    ''' <param name="preview">Indica se visualizzare un anteprima di stampa oppure stamparlo direttamente.</param>
    ''' <param name="modal">Indica se visualizzare l'anteprima in modalita' modale oppure no.</param>
    ''' <returns>True o False.</returns>
    Public Shared Function PrintReport(ByVal logicList As IList(Of ILogicReportPrint), ByVal preview As Boolean, ByVal modal As Boolean) As Boolean
        ' With no owner, the preview window opens without one.
        Return PrintReport(logicList, preview, modal, Nothing)
    End Function

    ''' <summary>
    ''' Effettua la stampa dei report indicati.
    ''' </summary>
    ''' <param name="logicList">Report da stampare.</param>
    ''' <param name="preview">Indica se visualizzare un anteprima di stampa oppure stamparlo direttamente.</param>
    ''' <param name="modal">Indica se visualizzare l'anteprima in modalita' modale oppure no.</param>
    ''' <param name="owner">Applicazione chiamante.</param>
    ''' <returns>True o False.</returns>
    Public Shared Function PrintReport(ByVal logicList As IList(Of ILogicReportPrint), ByVal preview As Boolean, ByVal modal As Boolean, ByVal owner As System.Windows.Window) As Boolean
        ' Stays True for a Nothing or empty list.
        Dim rv = True

        If logicList IsNot Nothing Then
            For Each logic In logicList
                ' Every report is attempted even after one fails. The result is False if any of
                ' them failed.
                If PrintReport(logic, preview, modal, owner) = False Then
                    rv = False
                End If
            Next
        End If

        Return rv
    End Function

    ''' <summary>
    ''' Effettua la stampa del report indicato.
    ''' </summary>
    ''' <param name="logic">Report da stampare.</param>
    ''' <param name="preview">Indica se visualizzare un anteprima di stampa oppure stamparlo direttamente.</param>
    ''' <param name="modal">Indica se visualizzare l'anteprima in modalita' modale oppure no.</param>
    ''' <returns>True o False.</returns>
    Public Shared Function PrintReport(ByVal logic As ILogicReportPrint, ByVal preview As Boolean, ByVal modal As Boolean) As Boolean
        Return PrintReport(logic, preview, modal, Nothing)
    End Function

    ''' <summary>
    ''' Effettua la stampa del report indicato.
    ''' </summary>
    ''' <param name="logic">Report da stampare.</param>
    ''' <param name="preview">Indica se visualizzare un anteprima di stampa oppure stamparlo direttamente.</param>
    ''' <param name="modal">Indica se visualizzare l'anteprima in modalita' modale oppure no.</param>
    ''' <param name="owner">Applicazione chiamante.</param>
    ''' <returns>True o False.</returns>
    Public Shared Function PrintReport(ByVal logic As ILogicReportPrint, ByVal preview As Boolean, ByVal modal As Boolean, ByVal owner As System.Windows.Window) As Boolean
        Try
            If logic Is Nothing Then
                Return False
            End If

            ' The report's own print action decides whether to go on. Its result must convert to
            ' Boolean, and False skips the report.
            Dim rv = CBool(logic.ActionPrint.Execute(Nothing))
            If rv = True Then
                Dim reportProvider = logic.ReportProvider
                If reportProvider Is Nothing Then
                    ' An action that returns True but has no provider still counts as a failure.
                    Return False
                End If

                If preview Then
                    Dim vw As New CrystalViewer()
                    ' The viewer's owner is set only when one is given.
                    If owner IsNot Nothing Then vw.Owner = owner
                    'modifica_01a.b_02b
                    Dim strReportTitle = If(reportProvider.ReportSettings IsNot Nothing, reportProvider.ReportSettings.ReportTitle, String.Empty)

                    If String.IsNullOrEmpty(strReportTitle) Then
                        ' TryCast yields Nothing for a provider that is not a Crystal provider.
                        vw.ShowReport(TryCast(reportProvider, CrystalReportProvider), modal, False)
                    Else
                        vw.ShowReport(TryCast(reportProvider, CrystalReportProvider), strReportTitle, modal, False)
                    End If
                    'modifica_01a.b_02e
                Else
                    reportProvider.PrintReport(False, 0, 0)
                End If
            End If

            Return rv
        Catch ex As Exception
            ' Any exception, including one from the print action, is shown to the user and
            ' reported as False rather than thrown.
            MsgBox(ex.Message)
        End Try

        Return False
    End Function

End Class
