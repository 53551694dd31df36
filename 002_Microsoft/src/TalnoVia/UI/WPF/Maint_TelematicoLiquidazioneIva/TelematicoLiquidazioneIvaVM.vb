Imports System.Windows
Imports System.Windows.Controls

Namespace TalnoVia.UI.WPF.Maint_TelematicoLiquidazioneIva

    ''' <summary>
    ''' View model della pagina: testata e moduli della liquidazione letti da Common.FileInput.
    ''' </summary>
    Public Class TelematicoLiquidazioneIvaVM
        Inherits ViewModelFormAncestor

        Public Shared PROP_ImportoVersamentiAutoUE As String = "ImportoVersamentiAutoUE"
        Public Shared PROP_CurrentItemModule As String = "CurrentItemModule"

        Private _page As TelematicoLiquidazioneIva_Page
        Private _logic As TelematicoLiquidazioneIvaLogic
        Private _currentItemModule As ModuliTelematicoLiquidazioneIva

        Public Sub New(ByVal page As TelematicoLiquidazioneIva_Page)
            _page = page
            _logic = New TelematicoLiquidazioneIvaLogic
            _logic.GetLiquidazioni(Common.Anno, Common.Trimestre)
            CommandExit = New CommandRelay(AddressOf commandExitExecute, Nothing)
        End Sub

        Public ReadOnly Property Titolo As String
            Get
                Return String.Format("Telematico Liquidazioni Iva - {0} - Anno {1} Trimestre {2}", Common.NomeAzienda, Common.Anno, Common.Trimestre)
            End Get
        End Property

#Region " Testata "

        Public Property UltimoMese As Integer
            Get
                Return _logic.UltimoMese
            End Get
            Set(ByVal value As Integer)
                _logic.UltimoMese = value
            End Set
        End Property

        Public Property CodiceCarica As eCodiceCarica
            Get
                Return _logic.CodiceCarica
            End Get
            Set(ByVal value As eCodiceCarica)
                _logic.CodiceCarica = value
            End Set
        End Property

        Public Property ImpegnoPresentazione As eImpegnoPresentazione
            Get
                Return _logic.ImpegnoPresentazione
            End Get
            Set(ByVal value As eImpegnoPresentazione)
                _logic.ImpegnoPresentazione = value
            End Set
        End Property

        Public ReadOnly Property ListaCodiciCarica As List(Of KeyValuePair(Of eCodiceCarica, String)) = ListaDescrizioni(Of eCodiceCarica)()

        Public ReadOnly Property ListaImpegniPresentazione As List(Of KeyValuePair(Of eImpegnoPresentazione, String)) = ListaDescrizioni(Of eImpegnoPresentazione)()

        ''' <summary>
        ''' I valori dell'enumerazione con la loro descrizione.
        ''' </summary>
        Private Shared Function ListaDescrizioni(Of T)() As List(Of KeyValuePair(Of T, String))
            Return (From value As T In [Enum].GetValues(GetType(T))
                    Select New KeyValuePair(Of T, String)(value, GetEnumDescription(CType(CObj(value), [Enum])))).ToList()
        End Function

#End Region

#Region " Moduli "

        Public ReadOnly Property ListaModuli As IList(Of ModuliTelematicoLiquidazioneIva)
            Get
                Return _logic.ListaModuli
            End Get
        End Property

        Public Property CurrentItemModule As ModuliTelematicoLiquidazioneIva
            Get
                Return _currentItemModule
            End Get
            Set(ByVal value As ModuliTelematicoLiquidazioneIva)
                _currentItemModule = value
                RaisePropertyChanged(PROP_CurrentItemModule)
                RaisePropertyChanged(PROP_ImportoVersamentiAutoUE)
            End Set
        End Property

        ''' <summary>
        ''' Versamenti auto UE del modulo selezionato: la modifica ricalcola l'importo da versare o a
        ''' credito del modulo e aggiorna la griglia.
        ''' </summary>
        Public Property ImportoVersamentiAutoUE As Double
            Get
                If CurrentItemModule Is Nothing Then Return 0
                Return CurrentItemModule.VersamentiAutoUE
            End Get
            Set(ByVal value As Double)
                If CurrentItemModule Is Nothing Then Return
                CurrentItemModule.VersamentiAutoUE = value
                _logic.AggiornaImportoDaVersareImportoACredito(CurrentItemModule)
                RaisePropertyChanged(PROP_ImportoVersamentiAutoUE)
                _page.Dispatcher.BeginInvoke(New Action(Sub()
                                                            _page.lstModuli.CommitEdit(DataGridEditingUnit.Row, True)
                                                            _page.lstModuli.Items.Refresh()
                                                        End Sub))
            End Set
        End Property

#End Region

#Region " Comandi "

        Public Property CommandExit As ICommandAncestor

        Private Function commandExitExecute(ByVal parameter As Object) As Object
            Window.GetWindow(_page).Close()
            Return Nothing
        End Function

#End Region

    End Class

End Namespace
