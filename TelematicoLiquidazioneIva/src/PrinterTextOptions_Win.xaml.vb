' Hosts the printer-choice view model as its DataContext and passes itself in, so the view model's
' commands can close it. Callers call Init, show the window, then read the chosen printer with
' GetOutputInfo. The Closing handler caches the result before disposing the view model.
Imports System.Windows
Imports Soltazo.Framework.Wizard

''' <summary>
''' Finestra standard per i comandi OK e Cancel.
''' </summary>
Public Class PrinterTextOptions_Win
  Implements IWinSimple

#Region " Constructors "
  Private _Stampante As String
  Private _vm As PrinterTextOptionsVM

  Sub New()
    ' Chiamata richiesta da Progettazione finestre.
    Me.InitializeComponent()

    ' Aggiungere l'eventuale codice di inizializzazione dopo la chiamata a InitializeComponent().
    _vm = New PrinterTextOptionsVM(Me)
    Me.DataContext = _vm

    ' Closing fires on every close path, including the title-bar button, so the result is captured
    ' even without OK or Cancel; in that case it is Nothing.
    AddHandler Me.Closing, AddressOf Me.OK_Win_Closing

  End Sub

  Private Sub OK_Win_Closing(s As Object, e As System.ComponentModel.CancelEventArgs) 'window closing event
    _Stampante = _vm.StampanteSelezionata
    ' After disposal the view model must not be used, which is why the result is cached in
    ' _Stampante first.
    _vm.Dispose()
  End Sub

#End Region

#Region " Properties "

#End Region

#Region " Metodi dell'interfaccia IWin "

  Public Function Init(ByVal PrmFlagShowError As Boolean, _
                       ByVal PrmFlagShowInfo As Boolean, _
                       ByVal PrmFunctionId As String, _
                       ByVal PrmDescrizioneProgramma As String) As eResult Implements IWinSimple.Init
    Try
      If _vm IsNot Nothing Then
        _vm.FlagShowError = PrmFlagShowError
        _vm.FlagShowInfo = PrmFlagShowInfo
        _vm.FunctionId = PrmFunctionId
      End If

      ' Before the dialog is shown, this normally stores Nothing, since no printer has been
      ' selected yet.
      _Stampante = _vm.SelectedPrinter

    Catch ex As Exception
      ' Any exception is reported as GenericError instead of being propagated.
      Return eResult.GenericError
    End Try

    Return eResult.OK
  End Function

  ''' <summary>
  ''' Gives the chosen printer only after the window has closed; before that it returns the value
  ''' stored by Init.
  ''' </summary>
  Public Sub GetOutputInfo(ByRef OutStampante As String)
    OutStampante = _Stampante
  End Sub

  Public Overloads Sub Close() Implements IWinSimple.Close
    MyBase.Close()
  End Sub

  ''' <summary>
  ''' Shadows Window.Owner so the same owner can be set through the IWinSimple interface.
  ''' </summary>
  Public Shadows Property Owner() As Window Implements IWinSimple.Owner
    Get
      Return MyBase.Owner
    End Get
    Set(ByVal value As Window)
      MyBase.Owner = value
    End Set
  End Property

#End Region

End Class
