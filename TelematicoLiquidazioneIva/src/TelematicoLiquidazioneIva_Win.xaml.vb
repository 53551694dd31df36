Imports System.Windows.Data

Public Class TelematicoLiquidazioneIva_Win


    Private _page As TelematicoLiquidazioneIva_Page

    Public Sub New()
        MyBase.New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata InitializeComponent().
        _page = New TelematicoLiquidazioneIva_Page()
        Me.Content = _page

        ' The window title follows the page's Title. OneWay never writes back, and an empty title
        ' is used when the binding yields no value.
        Dim titleBinding As New Binding("Title") With {
            .Mode = BindingMode.OneWay,
            .Source = _page,
            .FallbackValue = String.Empty
        }
        Me.SetBinding(System.Windows.Window.TitleProperty, titleBinding)

    End Sub
End Class
