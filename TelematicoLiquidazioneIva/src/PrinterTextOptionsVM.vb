' Backs a printer-choice dialog. On construction it loads the available printers and wires the OK
' and Cancel commands to the hosting window. SelectedPrinter follows the combo box as the user
' changes it. StampanteSelezionata is the dialog's result, set only by OK (the chosen name) or
' Cancel (an empty string). Both commands set that result before closing the window, because the
' window's Closing handler reads it.
Imports System.ComponentModel
Imports Soltazo.Framework.Wizard

Public Class PrinterTextOptionsVM
  Inherits ViewModelFormAncestor

#Region " Constructors "

  ''' <summary>
  ''' Inizializza l'istanza della view model.
  ''' </summary>
  ''' <param name="callingWin">Finestra contenitore che sta visualizzando i dati forniti dalla ViewModel.</param>
  Public Sub New(ByVal callingWin As IWinSimple)

    MyBase.New()

    _callingWin = callingWin
    ' Both commands always report themselves executable, so the only check is the blank-printer
    ' test inside commandOkExecute.
    Me.CommandOk = New CommandRelay(AddressOf Me.commandOkExecute, Function(p) True)
    Me.CommandCancel = New CommandRelay(AddressOf Me.commandCancelExecute, Function(p) True)
    Me.FlagShowError = False
    Me.FlagShowInfo = False
    Me.FunctionId = String.Empty
    ' The printer list is loaded once here, and assigning it through the property raises a change
    ' notification so the bound combo box fills.
    Me.AvailablePrinters = PrinterHelper.GetAvailablePrinters
  End Sub

#End Region

#Region " Public Properties "

  Private _callingWin As IWinSimple
  Private _FlagEditSearch As Boolean = False

  Dim _FlagShowError As Boolean
  Public Property FlagShowError() As Boolean
    Get
      Return _FlagShowError
    End Get
    Set(ByVal value As Boolean)
      _FlagShowError = value
    End Set
  End Property

  Dim _FlagShowInfo As Boolean
  Public Property FlagShowInfo() As Boolean
    Get
      Return _FlagShowInfo
    End Get
    Set(ByVal value As Boolean)
      _FlagShowInfo = value
    End Set
  End Property

  Private _FunctionId As String
  Public Property FunctionId() As String
    Get
      Return _FunctionId
    End Get
    Set(ByVal value As String)
      _FunctionId = value
    End Set
  End Property

#End Region

#Region " Proprieta che modificano il controllo CmbPrinters "

  ''' <summary>
  ''' Change notifications use this name, so it must match the bound property name exactly.
  ''' </summary>
  Public Shared PROP_AvailablePrinters As String = "AvailablePrinters"

  Private _availablePrinters As BindingList(Of String)
  Public Property AvailablePrinters() As BindingList(Of String)
    Get
      Return _availablePrinters
    End Get
    Set(ByVal value As BindingList(Of String))
      _availablePrinters = value
      RaisePropertyChanged(PROP_AvailablePrinters)
    End Set
  End Property

  Public Shared PROP_SelectedPrinter As String = "SelectedPrinter"

  Private _selectedPrinter As String
  Public Property SelectedPrinter() As String
    Get
      Return _selectedPrinter
    End Get
    Set(ByVal value As String)
      ' The field is stored before the notification, so listeners that read SelectedPrinter get
      ' the new value.
      _selectedPrinter = value
      RaisePropertyChanged(PROP_SelectedPrinter)
      _FlagEditSearch = True
    End Set
  End Property

  ''' <summary>
  ''' Stays Nothing until OK or Cancel runs, unlike SelectedPrinter, which changes with every pick
  ''' in the combo box.
  ''' </summary>
  Dim _StampanteSelezionata As String
  Public Property StampanteSelezionata() As String
    Get
      Return _StampanteSelezionata
    End Get
    Set(value As String)
      _StampanteSelezionata = value
    End Set
  End Property


#End Region

#Region " Commands "

  Private _CommandOk As ICommandAncestor
  Public Property CommandOk() As ICommandAncestor
    Get
      Return _CommandOk
    End Get
    Set(value As ICommandAncestor)
      _CommandOk = value
    End Set
  End Property

  Private _CommandCancel As ICommandAncestor
  Public Property CommandCancel() As ICommandAncestor
    Get
      Return _CommandCancel
    End Get
    Set(value As ICommandAncestor)
      _CommandCancel = value
    End Set
  End Property

  Protected Overridable Function commandOkExecute(ByVal parameter As Object) As Object

    ' A Nothing, empty or blank name such as "   " keeps the dialog open with a message.
    If String.IsNullOrWhiteSpace(Me.SelectedPrinter) Then
      MsgBox("Selezionare una stampante")
      Return Nothing
    End If

    ' This must happen before Close, because the window's Closing handler copies
    ' StampanteSelezionata.
    Me.StampanteSelezionata = Me.SelectedPrinter

    _callingWin.Close()
    Return Nothing

  End Function

  Protected Overridable Function commandCancelExecute(ByVal parameter As Object) As Object

    ' An empty string tells the caller the dialog was cancelled, which sets it apart from a chosen
    ' printer.
    Me.StampanteSelezionata = String.Empty

    _callingWin.Close()
    Return Nothing

  End Function


#End Region

End Class
