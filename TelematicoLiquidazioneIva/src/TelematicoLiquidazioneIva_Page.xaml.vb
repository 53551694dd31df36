' Hosts the declaration grid page. The constructor creates the view model, makes it the
' DataContext and hooks the grid's BeginningEdit event. When the column at display index 14 starts
' editing, a numeric editing template is built once and bound to the view model's
' ImportoVersamentiAutoUE value. A cell mouse-down handler puts the grid into edit mode on a
' single click.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports TalnoVia.Frame.UI.WPF.Controls
Imports TalnoVia.UI.WPF.Maint_TelematicoLiquidazioneIva

Public Class TelematicoLiquidazioneIva_Page

    Private _classId As String = "TelematicoLiquidazioneIva_Page"

    Private _vm As TelematicoLiquidazioneIvaVM

    Private _functionId As String = "Maint_TelematicoLiquidazioneIva"
    Private mytxt As TextBox

    Private _ischanging As Boolean

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        Try
            ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata InitializeComponent().
            _vm = New TelematicoLiquidazioneIvaVM(Me)
            Me.DataContext = _vm

            AddHandler lstModuli.BeginningEdit, AddressOf RowModule_BeginningEdit

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub
    Private Sub RowModule_BeginningEdit(sender As Object, e As DataGridBeginningEditEventArgs)

        If _vm Is Nothing OrElse _vm.CurrentItemModule Is Nothing OrElse e.Column Is Nothing Then Exit Sub

        ' The check uses visible column position, not the column object, so it depends on the
        ' current column order.
        If e.Column.DisplayIndex = 14 Then
            setGridColumnEditingTemplate()
        End If

    End Sub
    Private Sub setGridColumnEditingTemplate()

        ' The template is built only once: later edits find CellEditingTemplate already set and
        ' return.
        If _vm Is Nothing OrElse _vm.CurrentItemModule Is Nothing OrElse colImpVersamentiAutoUE.CellEditingTemplate IsNot Nothing Then Exit Sub

        Dim textArea As FrameworkElementFactory = getFilteredTextBox()
        textArea.SetValue(FrameworkElement.NameProperty, "txtVersamentiAutoUE")
        ' The source is the view model, not the row item, so every row edits one shared value, and
        ' it is committed when focus leaves the box.
        textArea.SetBinding(TextBox.TextProperty, New Binding(TelematicoLiquidazioneIvaVM.PROP_ImportoVersamentiAutoUE) With {
                            .Source = _vm,
                            .UpdateSourceTrigger = UpdateSourceTrigger.LostFocus
                            })

        colImpVersamentiAutoUE.CellEditingTemplate = New DataTemplate() With {.VisualTree = textArea}

    End Sub
    Private Function getFilteredTextBox() As FrameworkElementFactory
        Dim textArea As New FrameworkElementFactory(GetType(NumericTextBox))

        textArea.SetValue(FocusAttacher.FocusProperty, True)
        textArea.SetValue(TextBox.TextAlignmentProperty, TextAlignment.Right)
        textArea.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)

        Return textArea
    End Function
    Private Sub DataGridCell_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Dim dataGridCell As DataGridCell = TryCast(sender, DataGridCell)
        ' When the cell's Parent is not the grid, UIHelper.TryFindParent searches the element tree
        ' for it.
        Dim dataGrid As DataGrid = TryCast(dataGridCell.Parent, DataGrid)
        If dataGrid Is Nothing AndAlso dataGridCell IsNot Nothing Then
            dataGrid = UIHelper.TryFindParent(Of DataGrid)(dataGridCell)
        End If
        ' Any exception from BeginEdit, including one from a grid that was never found, is
        ' swallowed so a click cannot interrupt the UI.
        Try

            dataGrid.BeginEdit()
        Catch

        End Try

    End Sub

End Class
