''' <summary>
''' Holds the heading data of the VAT settlement communication: taxpayer and group identifiers, tax
''' year, last month, declarant and intermediary details, signature and confirmation flags, and the
''' modules. The constructor creates an empty module list, so callers can add modules directly to a
''' new instance.
''' </summary>
Public Class TestataTelematicoLiquidazioneIva

  Public Sub New()
    Me.ListaModuli = New List(Of ModuliTelematicoLiquidazioneIva)
  End Sub


  Public Property CodiceFiscale As String
  Public Property AnnoImposta As Integer
  Public Property PartitaIva As String
  Public Property PartitaIvaControllante As String
  Public Property UltimoMese As Integer
  Public Property LiquidazioneGruppo As Boolean
  Public Property CodiceFiscaleDichiarante As String
  Public Property CodiceCarica As String
  Public Property CodiceFiscaleSocietaDichiarante As String
  Public Property FirmaDichiarante As Boolean
  Public Property CFIntermediario As String
  Public Property ImpegnoPresentazione As Integer
  Public Property DataImpegno As Date
  Public Property FirmaIncaricato As Boolean
  Public Property FlagConferma As Integer
  Public Property ListaModuli As IList(Of ModuliTelematicoLiquidazioneIva)
End Class
