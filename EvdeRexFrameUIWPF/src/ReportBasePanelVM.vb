Imports System.IO
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Windows.Input

''' <summary>
''' View Model: Stampa report con anteprima.
''' </summary>
''' <remarks></remarks>
Public Class ReportBasePanelVM
    Inherits ViewModelFormAncestor

    ''' <summary>
    ''' Stampanti disponibili
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AvailablePrinters As BindingList(Of String)

    ''' <summary>
    ''' Stampante preferenziale
    ''' </summary>
    ''' <remarks></remarks>
    Protected _printerName As String
    Protected Const PROP_PrinterName As String = "PrinterName"

    ''' <summary>
    ''' Numero delle copi
    ''' </summary>
    ''' <remarks></remarks>
    Protected _copies As Integer
    Protected Const PROP_Copies As String = "Copies"

    ''' <summary>
    ''' Testo a sinistra
    ''' </summary>
    ''' <remarks></remarks>
    Private m_LeftText As String

    ''' <summary>
    ''' Comando di anteprima
    ''' </summary>
    ''' <remarks></remarks>
    Private m_CommandPreview As ICommand

    ''' <summary>
    ''' Comando di stampa
    ''' </summary>
    ''' <remarks></remarks>
    Private m_CommandPrint As ICommand

    ''' <summary>
    ''' Comando di uscita
    ''' </summary>
    ''' <remarks></remarks>
    Private m_CommandExit As ICommand

    ''' <summary>
    ''' Provider dei report da stampare
    ''' </summary>
    ''' <remarks></remarks>
    Protected _reportProvider As IReportProvider

    ''' <summary>
    ''' Window chiamante
    ''' </summary>
    ''' <remarks></remarks>
    Protected _callingWin As IWinSimple

    ''' <summary>
    ''' Costruttore
    ''' </summary>
    ''' <param name="win">Windows chiamante</param>
    ''' <param name="reportProvider">Provider del report</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal win As IWinSimple, ByVal reportProvider As IReportProvider)
        '==========================================================================================================================
        _callingWin = win
        ' Nothing is accepted here, but AssignDefaultPrinter and the commands need a provider with
        ' settings.
        _reportProvider = reportProvider
        '==========================================================================================================================
        'Imposta comandi
        CommandPreview = New CommandRelay(AddressOf Me.commandPreviewExecute, AddressOf Me.commandPreviewCanExecute)
        ' The can-execute checks always return True, so all validation happens inside the execute
        ' methods.
        CommandPrint = New CommandRelay(AddressOf Me.commandPrintExecute, AddressOf Me.commandPrintCanExecute)
        CommandExit = New CommandRelay(AddressOf Me.commandExitExecute, AddressOf Me.commandExitCanExecute)
        '==========================================================================================================================
        'modifica_01a.b_02b
        Dim strReportTitle = String.Empty
        If Not reportProvider Is Nothing Then
            strReportTitle = reportProvider.ReportSettings.ReportTitle
        End If
        'modifica_01a.b_02e
        '==========================================================================================================================
        'Visualizza le testate stampe selezionabili
        AvailablePrinters = PrinterHelper.GetAvailablePrinters()

        '==========================================================================================================================
        'Imposta le copie in base alle impostazioni report
        If Not reportProvider Is Nothing AndAlso reportProvider.ReportSettings.ReportCopies > 0 Then
            ' Example: ReportCopies 3 gives 3 copies, while 0 or a negative value gives 1.
            Copies = _reportProvider.ReportSettings.ReportCopies
        Else
            Copies = 1
        End If
    End Sub

    ''' <summary>
    ''' Funzione nascosta: cancellazione dati in memoria
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub OnDispose()
        ' Empties the list the ComboBox is bound to before dropping the reference.
        AvailablePrinters.Clear()
        AvailablePrinters = Nothing
    End Sub

    ''' <summary>
    ''' Stampanti disponibili
    ''' </summary>
    ''' <value>Elenco stampanti</value>
    ''' <returns>Elenco stampanti</returns>
    ''' <remarks></remarks>
    Public Property AvailablePrinters() As BindingList(Of String)
        Get
            Return m_AvailablePrinters
        End Get
        Protected Set(ByVal value As BindingList(Of String))
            m_AvailablePrinters = value
        End Set
    End Property

    ''' <summary>
    ''' Stampante preferenziale
    ''' </summary>
    ''' <value>Nome stampante</value>
    ''' <returns>Nome stampante</returns>
    ''' <remarks></remarks>
    Public Property PrinterName() As String
        Get
            Return _printerName
        End Get
        Set(ByVal value As String)
            _printerName = value
            ' Notifies the view so the ComboBox selection follows changes made in code, such as
            ' AssignDefaultPrinter.
            RaisePropertyChanged(PROP_PrinterName)
        End Set
    End Property

    ''' <summary>
    ''' Numero delle copie
    ''' </summary>
    ''' <value>Nome delle copie</value>
    ''' <returns>Nome delle copie</returns>
    ''' <remarks></remarks>
    Public Property Copies() As Integer
        Get
            Return _copies
        End Get
        Set(ByVal value As Integer)
            ' Not range-checked. The text box can store 0 or negatives, which printing rejects,
            ' while the scroll bar supplies only 1 to 999.
            _copies = value
            RaisePropertyChanged(PROP_Copies)
        End Set
    End Property

    ''' <summary>
    ''' Testo a sinistra
    ''' </summary>
    ''' <value>Testo</value>
    ''' <returns>Testo</returns>
    ''' <remarks></remarks>
    Public Property LeftText() As String
        Get
            Return m_LeftText
        End Get
        Set(ByVal value As String)
            m_LeftText = value
        End Set
    End Property

#Region " Comandi "
    ''' <summary>
    ''' Implementazione Funzione di comando Preview
    ''' </summary>
    ''' <value>Comando preview</value>
    ''' <returns>Comando</returns>
    ''' <remarks></remarks>
    Public Property CommandPreview() As ICommand
        Get
            Return m_CommandPreview
        End Get
        Protected Set(ByVal value As ICommand)
            m_CommandPreview = value
        End Set
    End Property

    ''' <summary>
    ''' Implementazione Funzione di comando Print
    ''' </summary>
    ''' <value>Comando print</value>
    ''' <returns>Comando</returns>
    ''' <remarks></remarks>
    Public Property CommandPrint() As ICommand
        Get
            Return m_CommandPrint
        End Get
        Protected Set(ByVal value As ICommand)
            m_CommandPrint = value
        End Set
    End Property

    ''' <summary>
    ''' Implementazione Funzione di comando Exit
    ''' </summary>
    ''' <value>Comando uscita</value>
    ''' <returns>Comando</returns>
    ''' <remarks></remarks>
    Public Property CommandExit() As ICommand
        Get
            Return m_CommandExit
        End Get
        Protected Set(ByVal value As ICommand)
            m_CommandExit = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Assegna la stampante preferenziale all'oggetto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AssignDefaultPrinter()
        ' Needs a provider with settings, and must run after the constructor has filled
        ' AvailablePrinters.
        Dim strPrinter As String = _reportProvider.ReportSettings.PrinterName

        'Se ho impostato una stampante controllo che sia presente tra quelle disponibili
        If Not String.IsNullOrEmpty(strPrinter) Then
            ' Exact, case-sensitive match against the installed names. An unknown saved printer
            ' falls back to the system default.
            If Me.AvailablePrinters.IndexOf(strPrinter) = -1 Then strPrinter = String.Empty
        End If

        'Se non era definita cerco una stampanta predefinita
        If String.IsNullOrEmpty(strPrinter) Then
            Dim objPS As New PrinterSettings
            Try
                ' A new PrinterSettings reports the system default printer. If reading it throws,
                ' no printer is chosen.
                strPrinter = objPS.PrinterName
            Catch ex As Exception
                strPrinter = String.Empty
            Finally
                objPS = Nothing
            End Try
        End If

        'Assegna al controllo
        If Not String.IsNullOrEmpty(strPrinter) Then
            PrinterName = strPrinter
        Else
            ' Nothing leaves the ComboBox without a selection, and printing then asks the user to
            ' choose one.
            PrinterName = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Overridable so derived panels can add checks. Returning False stops preview and print after
    ''' the message is shown.
    ''' </summary>
    Protected Overridable Function checkReportBaseParameters() As Boolean
        Dim blnOK As Boolean = True

        If blnOK Then
            ' File.Exists is False for a missing, empty or Nothing path, so each of these blocks
            ' output.
            If Not File.Exists(_reportProvider.ReportSettings.ReportFileName) Then
                MsgBox("File con il report inesistente." & System.Environment.NewLine & _reportProvider.ReportSettings.ReportFileName)
                blnOK = False
            End If
        End If

        Return blnOK
    End Function

    ''' <summary>
    ''' Implementazione esecuzione comando di preview
    ''' </summary>
    ''' <param name="parameter">Parametro</param>
    ''' <returns>Resagione oppure Nulla</returns>
    ''' <remarks></remarks>
    Protected Overridable Function commandPreviewExecute(ByVal parameter As Object) As Object
        ' Preview needs only the report file; printer and copies are not checked.
        If Not checkReportBaseParameters() Then Return Nothing

        '===============================================================================================================
        If _reportProvider.[GetType]() Is GetType(CrystalReportProvider) OrElse _reportProvider.[GetType]().IsSubclassOf(GetType(CrystalReportProvider)) Then
            ' Only Crystal providers, or classes derived from them, get a preview. For any other
            ' provider this command does nothing.
            Dim vw As New CrystalViewer()
            ' Nothing when the calling window is not a WPF Window.
            vw.Owner = TryCast(_callingWin, System.Windows.Window)
            'modifica_01a.b_02b
            If String.IsNullOrEmpty(_reportProvider.ReportSettings.ReportTitle) Then
                ' An empty title uses the viewer overload without one.
                vw.ShowReport(TryCast(_reportProvider, CrystalReportProvider), True)
            Else
                vw.ShowReport(TryCast(_reportProvider, CrystalReportProvider), _reportProvider.ReportSettings.ReportTitle, True)
            End If
            'modifica_01a.b_02e
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Implementazione verifica esecuzione comando di preview
    ''' </summary>
    ''' <param name="parameter">Parametro</param>
    ''' <returns>Resagione oppure Nulla</returns>
    ''' <remarks></remarks>
    Protected Overridable Function commandPreviewCanExecute(ByVal parameter As Object) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Implementazione esecuzione comando di stampa
    ''' </summary>
    ''' <param name="parameter">Parametro</param>
    ''' <returns>Nulla</returns>
    ''' <remarks></remarks>
    Protected Overridable Function commandPrintExecute(ByVal parameter As Object) As Object
        ' A missing printer stops printing here, before the report file is checked.
        If String.IsNullOrEmpty(Me.PrinterName) Then
            MsgBox("Selezionare una stampante")
            Return Nothing
        End If

        'Verifico che i parametri base siano corretti
        Dim blnPrint = checkReportBaseParameters()

        'Verifica che sia stata selezionata una stampante
        If blnPrint AndAlso String.IsNullOrEmpty(Me.PrinterName) Then
            MsgBox("Nessuna stampante selezionata")
            blnPrint = False
        End If

        'Verifica che il numero delle copi sia >0
        If blnPrint AndAlso Me.Copies < 1 Then
            ' Catches 0 or negative counts typed into the text box.
            MsgBox("Impostare il numero delle copie") : blnPrint = False
        End If

        'Esce se almeno una condizione è non valida
        If Not blnPrint Then Return Nothing

        'Effettua la stampa con la stampante definita sulla macchina
        _reportProvider.ReportSettings.PrinterName = Me.PrinterName
        ' The chosen printer and copies are written back into the provider's settings, so later
        ' prints through this provider reuse them.
        _reportProvider.ReportSettings.ReportCopies = Me.Copies

        _reportProvider.PrintReport(False, 0, 0)

        Return Nothing
    End Function

    ''' <summary>
    ''' Implementazione verifica esecuzione comando di stampa
    ''' </summary>
    ''' <param name="parameter">Parametro</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Protected Overridable Function commandPrintCanExecute(ByVal parameter As Object) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Implementazione esecuzione comando uscita
    ''' </summary>
    ''' <param name="parameter">Parametro</param>
    ''' <returns>Nulla</returns>
    ''' <remarks></remarks>
    Protected Overridable Function commandExitExecute(ByVal parameter As Object) As Object
        ' Closes through IWinSimple. For the panel this raises Closing, which disposes this view
        ' model.
        _callingWin.Close()
        Return Nothing
    End Function

    ''' <summary>
    ''' Implementazione verifica esecuzione comando uscita
    ''' </summary>
    ''' <param name="parameter">Parametro</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Protected Overridable Function commandExitCanExecute(ByVal parameter As Object) As Boolean
        Return True
    End Function

End Class
