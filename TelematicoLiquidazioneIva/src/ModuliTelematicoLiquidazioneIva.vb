''' <summary>
''' Holds text fields and Double amounts as plain read-write auto-properties, with no validation or
''' computation, so any consistency between the amounts is left to whatever code fills them in.
''' </summary>
Public Class ModuliTelematicoLiquidazioneIva
  ''' <summary>
  ''' Text fields start empty so they are never Nothing. MetodoUtilizzato is not set here and stays
  ''' Nothing. Numeric amounts default to 0.
  ''' </summary>
  Public Sub New()
    Me.Mese = String.Empty
    Me.Trimestre = String.Empty
    Me.TrimestreTelematico = String.Empty
    Me.SubFornitura = String.Empty
    Me.EventiEccezionali = String.Empty
  End Sub

  Public Property Mese As String
  Public Property Trimestre As String
  Public Property TrimestreTelematico As String
  Public Property SubFornitura As String
  Public Property EventiEccezionali As String
  ''' <summary>
  ''' The amounts are Double, so adding many values can leave small binary rounding errors. Round
  ''' them before comparing or formatting, or a result expected to be exactly zero may not be.
  ''' </summary>
  Public Property TotaleOperazioniAttive As Double
  Public Property TotaleOperazioniPassive As Double
  Public Property IvaEsigibile As Double
  Public Property IvaDetratta As Double
  Public Property IvaDovuta As Double
  Public Property IvaCredito As Double
  Public Property DebitoPrecedente As Double
  Public Property CreditoPeriodoPrecedente As Double
  Public Property CreditoAnnoPrecedente As Double
  Public Property CreditiImposta As Double
  Public Property VersamentiAutoUE As Double
  Public Property InteressiDovuti As Double
  Public Property Acconto As Double
  Public Property MetodoUtilizzato As String
  Public Property ImportoDaVersare As Double
  Public Property ImportoACredito As Double
End Class
