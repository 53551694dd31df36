Imports System.Windows
Imports System.Windows.Controls

Namespace TalnoVia.UI.WPF.Maint_TelematicoLiquidazioneIva

    ''' <summary>
    ''' View model della pagina: testata e moduli della liquidazione letti da Common.FileInput.
    ''' </summary>
    Public Class TelematicoLiquidazioneIvaVM
        Inherits ViewModelFormAncestor

        ''' <summary>
        ''' These are the names given to RaisePropertyChanged, so each must equal its property's
        ''' name for bindings to refresh.
        ''' </summary>
        Public Shared PROP_ImportoVersamentiAutoUE As String = "ImportoVersamentiAutoUE"
        Public Shared PROP_CurrentItemModule As String = "CurrentItemModule"
        Public Shared PROP_PrinterName As String = "PrinterName"
        Public Shared PROP_NumeroCopie As String = "NumeroCopie"

        Private _page As TelematicoLiquidazioneIva_Page
        Private _logic As TelematicoLiquidazioneIvaLogic
        Private _currentItemModule As ModuliTelematicoLiquidazioneIva
        Private _printerName As String
        ''' <summary>
        ''' Starts at 1, so printing without touching the copies field prints one copy.
        ''' </summary>
        Private _numeroCopie As Integer = 1

        Public Sub New(ByVal page As TelematicoLiquidazioneIva_Page)
            _page = page
            _logic = New TelematicoLiquidazioneIvaLogic
            ' The liquidazioni for Common's year and quarter are loaded before any property reads
            ' _logic, so Common must be filled before the page builds this view model.
            _logic.GetLiquidazioni(Common.Anno, Common.Trimestre)
            CommandExit = New CommandRelay(AddressOf commandExitExecute, Nothing)
            CommandSelectPrinter = New CommandRelay(AddressOf commandSelectPrinterExecute, Nothing)
            ' Printing is enabled only once a printer name is set; the PrinterName setter raises
            ' CanExecuteChanged. The other commands pass Nothing, so they can always run.
            CommandPrint = New CommandRelay(AddressOf commandPrintExecute, Function(p) Not String.IsNullOrEmpty(PrinterName))
            CommandTelematico = New CommandRelay(AddressOf commandTelematicoExecute, Nothing)
        End Sub

        Public ReadOnly Property Titolo As String
            Get
                ' Used as the window's caption, as the description passed to the printer dialog,
                ' and as the printed report's title.
                Return String.Format("Telematico Liquidazioni Iva - {0} - Anno {1} Trimestre {2}", Common.NomeAzienda, Common.Anno, Common.Trimestre)
            End Get
        End Property

#Region " Testata "

        ''' <summary>
        ''' The header properties read and write _logic directly and raise no PropertyChanged, so a
        ''' value that _logic changes by itself is not shown until the binding reads it again.
        ''' </summary>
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

        ''' <summary>
        ''' Both lists are built once, when the view model is created, from every value of the
        ''' enumeration.
        ''' </summary>
        Public ReadOnly Property ListaCodiciCarica As List(Of KeyValuePair(Of eCodiceCarica, String)) = ListaDescrizioni(Of eCodiceCarica)()

        Public ReadOnly Property ListaImpegniPresentazione As List(Of KeyValuePair(Of eImpegnoPresentazione, String)) = ListaDescrizioni(Of eImpegnoPresentazione)()

        ''' <summary>
        ''' I valori dell'enumerazione con la loro descrizione.
        ''' </summary>
        Private Shared Function ListaDescrizioni(Of T)() As List(Of KeyValuePair(Of T, String))
            ' T has no Enum constraint, so each value is boxed with CObj before the cast to [Enum]
            ' that GetEnumDescription takes; a T that is not an enumeration makes GetValues throw.
            ' The pairs come in the order GetValues returns, which is by the underlying value.
            Return (From value As T In [Enum].GetValues(GetType(T))
                    Select New KeyValuePair(Of T, String)(value, GetEnumDescription(CType(CObj(value), [Enum])))).ToList()
        End Function

#End Region

#Region " Moduli "

        ''' <summary>
        ''' This is _logic's own list, so grid edits change the modules that GetModuliPrint and
        ''' ScriviTelematico later use.
        ''' </summary>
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
                ' ImportoVersamentiAutoUE is raised too, so its field shows the newly selected
                ' module's amount.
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
                ' With no module selected the field reads 0, and the setter ignores writes.
                If CurrentItemModule Is Nothing Then Return 0
                Return CurrentItemModule.VersamentiAutoUE
            End Get
            Set(ByVal value As Double)
                If CurrentItemModule Is Nothing Then Return
                CurrentItemModule.VersamentiAutoUE = value
                ' The amount to pay or in credit is recalculated before the notification, so
                ' bindings read the new figures.
                _logic.AggiornaImportoDaVersareImportoACredito(CurrentItemModule)
                RaisePropertyChanged(PROP_ImportoVersamentiAutoUE)
                ' The commit and refresh run after the setter has returned. The row's pending edit
                ' is committed first, because Items.Refresh throws while the DataGrid is in an
                ' edit transaction; the refresh then makes the grid read the recalculated amounts
                ' again.
                _page.Dispatcher.BeginInvoke(New Action(Sub()
                                                            _page.lstModuli.CommitEdit(DataGridEditingUnit.Row, True)
                                                            _page.lstModuli.Items.Refresh()
                                                        End Sub))
            End Set
        End Property

#End Region

#Region " Stampa "

        Public Property PrinterName As String
            Get
                Return _printerName
            End Get
            Set(ByVal value As String)
                _printerName = value
                RaisePropertyChanged(PROP_PrinterName)
                ' Tells bindings to query CommandPrint's CanExecute again, so the print button
                ' turns on once a name is set.
                CommandPrint.OnCanExecuteChanged()
            End Set
        End Property

        Public Property NumeroCopie As Integer
            Get
                Return _numeroCopie
            End Get
            Set(ByVal value As Integer)
                _numeroCopie = value
                RaisePropertyChanged(PROP_NumeroCopie)
            End Set
        End Property

#End Region

#Region " Comandi "

        Public Property CommandSelectPrinter As ICommandAncestor
        Public Property CommandPrint As ICommandAncestor
        Public Property CommandTelematico As ICommandAncestor

        ''' <summary>
        ''' Sceglie la stampante: Annulla lascia quella scelta prima.
        ''' </summary>
        Private Function commandSelectPrinterExecute(ByVal parameter As Object) As Object
            Dim win As New PrinterTextOptions_Win
            win.Owner = Window.GetWindow(_page)
            ' The two False flags are the dialog's PrmFlagShowError and PrmFlagShowInfo arguments.
            win.Init(False, False, "Maint_TelematicoLiquidazioneIva", Titolo)
            win.ShowDialog()
            Dim stampante As String = Nothing
            ' stampante starts as Nothing, so if GetOutputInfo leaves it empty the previous
            ' PrinterName, and therefore the print command's state, is kept.
            win.GetOutputInfo(stampante)
            If Not String.IsNullOrEmpty(stampante) Then PrinterName = stampante
            Return Nothing
        End Function

        ''' <summary>
        ''' Stampa il modello di comunicazione sulla stampante scelta.
        ''' </summary>
        Private Function commandPrintExecute(ByVal parameter As Object) As Object
            ' The front page and module data are taken at print time, so they include the latest
            ' versamenti edits. Using disposes the print logic once PrintReport returns.
            Using logicPrint As New TelematicoLiquidazioneIvaLogicPrint(_logic.GetFrontespizioPrint(), _logic.GetModuliPrint(), Titolo, PrinterName, NumeroCopie)
                ReportPrintHelper.PrintReport(logicPrint, False, True, Window.GetWindow(_page))
            End Using
            Return Nothing
        End Function

        Public Property CommandExit As ICommandAncestor

        ''' <summary>
        ''' Controlla i codici e scrive il file telematico in Common.FileOutput.
        ''' </summary>
        Private Function commandTelematicoExecute(ByVal parameter As Object) As Object
            ' All six checks run here, when the dictionary is built, even if an earlier one fails.
            ' An empty controlling company VAT number counts as valid, while the other five codes
            ' are always checked.
            Dim codici As New Dictionary(Of String, Boolean) From {
                {"Codice fiscale", _logic.CheckupFiscalCode(_logic.CodiceFiscale)},
                {"Codice fiscale del dichiarante", _logic.CheckupFiscalCode(_logic.CFDichiarante)},
                {"Codice fiscale della societa' dichiarante", _logic.CheckupFiscalCode(_logic.CodiceFiscaleSocietaDichiarante)},
                {"Codice fiscale dell'incaricato", _logic.CheckupFiscalCode(_logic.CFIncaricato)},
                {"Partita IVA", _logic.CheckupPartitaIva(_logic.PartitaIva)},
                {"Partita IVA della controllante", String.IsNullOrEmpty(_logic.PartitaIvaControllante) OrElse _logic.CheckupPartitaIva(_logic.PartitaIvaControllante)}}
            ' When every check passes, FirstOrDefault returns a default pair whose Key is Nothing.
            ' Example: if only the declarant's fiscal code fails, the message begins "Codice
            ' fiscale del dichiarante non valido" and no file is written.
            Dim errato As String = codici.FirstOrDefault(Function(c) Not c.Value).Key
            If errato IsNot Nothing Then
                MsgBox(errato & " non valido: il file telematico non e' stato scritto.", MsgBoxStyle.Exclamation, "Telematico Liquidazioni Iva")
            ElseIf _logic.ScriviTelematico(Common.FileOutput) = eResult.OK Then
                MsgBox("File telematico scritto in " & Common.FileOutput, MsgBoxStyle.Information, "Telematico Liquidazioni Iva")
            Else
                MsgBox("Impossibile scrivere il file telematico " & Common.FileOutput, MsgBoxStyle.Critical, "Telematico Liquidazioni Iva")
            End If
            Return Nothing
        End Function

        Private Function commandExitExecute(ByVal parameter As Object) As Object
            ' Closes the window that hosts the page.
            Window.GetWindow(_page).Close()
            Return Nothing
        End Function

#End Region

    End Class

End Namespace
