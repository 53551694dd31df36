Imports System.ComponentModel

''' <summary>
''' Window base: Stampa preview report
''' </summary>
''' <remarks></remarks>
Public Class ReportBasePanel
    Implements IWinReport

    ''' <summary>
    ''' View Model
    ''' </summary>
    ''' <remarks></remarks>
    Private _vm As ReportBasePanelVM

    ''' <summary>
    ''' Finestra proprietaria
    ''' </summary>
    ''' <remarks></remarks>
    Private _owner As System.Windows.Window

    ''' <summary>
    ''' Visualizza il report.
    ''' </summary>
    ''' <param name="reportProvider">Provider del report da visualizzare.</param>
    ''' <param name="modal">Indica se la finesta e' modale oppure no.</param>
    Public Sub ShowReport(ByVal reportProvider As IReportProvider, ByVal modal As Boolean) Implements IWinReport.ShowReport
        ' The view model must exist and be the DataContext before the window shows, since
        ' ShowDialog blocks until the window closes.
        _vm = New ReportBasePanelVM(Me, reportProvider)
        Me.DataContext = _vm
        ' Runs after the view model constructor has filled the printer list, so the saved name can
        ' be matched against it.
        _vm.AssignDefaultPrinter()

        If modal Then
            Me.ShowDialog()
        Else
            Me.Show()
        End If
    End Sub

    ''' <summary>
    ''' Distruzione View Model
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    ''' <remarks></remarks>
    Private Sub Window_Closing(ByVal sender As System.Object, ByVal e As CancelEventArgs)
        If _vm IsNot Nothing Then
            ' Cleared here so scroll events that arrive after closing find no view model.
            _vm.Dispose()
            _vm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Scroll Value Changed
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    ''' <remarks></remarks>
    Private Sub scrollCopies_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        ' Also covers events raised before ShowReport has created the view model.
        If _vm Is Nothing Then Return
        _vm.Copies = Convert.ToInt32(e.NewValue)
    End Sub

    ''' <summary>
    ''' Chiude la finestra
    ''' </summary>
    ''' <remarks></remarks>
    Public Shadows Sub Close() Implements IWinSimple.Close
        ' Closing through this raises Window_Closing, which disposes the view model.
        MyBase.Close()
    End Sub

    ''' <summary>
    ''' Finestra proprietaria
    ''' </summary>
    ''' <value>Finestra</value>
    ''' <returns>Finestra</returns>
    ''' <remarks></remarks>
    Public Shadows Property Owner() As System.Windows.Window Implements IWinSimple.Owner
        Get
            Return _owner
        End Get
        Set(ByVal value As System.Windows.Window)
            ' Kept only in this field; the base Window.Owner is not assigned here.
            _owner = value
        End Set
    End Property

End Class
