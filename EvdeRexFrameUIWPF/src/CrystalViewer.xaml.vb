''' <summary>
''' Finestra di anteprima del report
''' </summary>
Public Class CrystalViewer

    ''' <summary>
    ''' Visualizza il report con il titolo della finestra.
    ''' </summary>
    Public Sub ShowReport(ByVal reportProvider As CrystalReportProvider, ByVal modal As Boolean, Optional ByVal showInTaskbar As Boolean = True)
        ShowReport(reportProvider, Me.Title, modal, showInTaskbar)
    End Sub

    ''' <summary>
    ''' Visualizza il report con il titolo indicato.
    ''' </summary>
    Public Sub ShowReport(ByVal reportProvider As CrystalReportProvider, ByVal title As String, ByVal modal As Boolean, Optional ByVal showInTaskbar As Boolean = True)
        Me.Title = title
        Me.ShowInTaskbar = showInTaskbar
        crViewer.ViewerCore.ReportSource = reportProvider.CreateReport()
        If modal Then
            Me.ShowDialog()
        Else
            Me.Show()
        End If
    End Sub

End Class
