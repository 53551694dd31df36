' Loads a periodic VAT settlement from a semicolon-separated file into a header object with a list
' of modules. It computes each module's balance, then turns the data into printable rows or an XML
' submission file. Every public property of the logic class reads and writes the private
' TestataTelematico, which GetLiquidazioni replaces and fills. GetFrontespizioPrint,
' GetModuliPrint and ScriviTelematico read that state back through the properties. Arrotonda
' serves the balance computation, while CheckupFiscalCode and CheckupPartitaIva check the check
' characters of Italian tax codes. LogicAncestor gives the logic class a dispose pattern that runs
' its cleanup at most once.
Imports Common
Imports System.IO
Imports System.ComponentModel

Public Enum eResult
	OK = 1
	Empty = 8 'ISTANZA NULLA, IL RECORD NON ESISTE
	'errori che richiedono "Retry"
	DeadLock = 3
	'errori da considerarsi "gravi"
	DuplicateKey = 4 'tentativo di inserimento di chiave gia esistente
	InsertError = 9
	UpdateError = 10
	DeleteError = 11
	'causa errore imprevisto
	GenericError = 7
	Retry = 2 'NON USARE, UTILIZZARE INVECE DEADLOCK
End Enum

''' <summary>
''' The values 1 and 2 go out as numbers in print and XML; 0, which has no member here, is left
''' blank in print and omitted from the XML.
''' </summary>
Public Enum eImpegnoPresentazione
	<Description("Contribuente")>
	Contribuente = 1
	<Description("Soggetto che invia la dichiarazione")>
	Invio = 2
End Enum

''' <summary>
''' GetLiquidazioni keeps only these three codes from the file and turns anything else into Nessuno;
''' Nessuno (0) is blanked in print and omitted from the XML.
''' </summary>
Public Enum eTelematicoLiquidazioneIvaEventiEccezionali
	<Description("Nessuno")>
	Nessuno = 0
	<Description("Vittime di richieste estorsive")>
	VittimeRichiesteEstorsive = 1
	<Description("Altri")>
	Altri = 9
End Enum

''' <summary>
''' Dispose() runs OnDispose and suppresses finalization, while the finalizer calls Dispose(False),
''' which only marks the object disposed, so overrides of OnDispose never run from the finalizer.
''' </summary>
Public MustInherit Class LogicAncestor
	Inherits BindableObject
	Implements IDisposable

	Private _disposed As Boolean = False
	Private m_FatherContext As String

	''' <summary>
	''' Costruttore, vuoto.
	''' </summary>
	Protected Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Distruttore, prevede una chiamata al metodo Dispose con parametro False.
	''' </summary>
	Protected Overrides Sub Finalize()
		Me.Dispose(False)
	End Sub

	''' <summary>
	''' Sovraccarico del metodo Dispose nullo; lascio la possibilità di chiamare il metodo usando Dispose().
	''' </summary>
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' Metodo di dispose protetto che lascia la classe derivata libera di chiamarlo direttamente passando il parametro desiderato.
	''' </summary>
	Protected Overloads Sub Dispose(ByVal disposing As Boolean)
		' The flag makes every call after the first do nothing, so OnDispose runs at most once
		' whichever overload comes first.
		If (Not _disposed) Then
			If disposing Then OnDispose()
			_disposed = True
		End If
	End Sub

	''' <summary>
	''' Evento OnDispose; viene lanciato se il valore passato al metodo Dispose è true.
	''' </summary>
	Protected Overridable Sub OnDispose()
		' Nessuna pulitura da eseguire a livello di classe base.
	End Sub

	''' <summary>
	''' Readable by anyone but settable only from derived classes.
	''' </summary>
	Public Property FatherContext As String
		Get
			Return m_FatherContext
		End Get
		Protected Set(value As String)
			m_FatherContext = value
		End Set
	End Property

End Class


Public Class TelematicoLiquidazioneIvaLogic
	Inherits LogicAncestor

	Private _classId As String = "TelematicoLiquidazioneIvaLogic"

	''' <summary>
	''' Creates an empty header so the forwarding properties work before any load; a failure is
	''' shown in a message box instead of being thrown, leaving TestataTelematico Nothing.
	''' </summary>
	Public Sub New()
		MyBase.New()
		Try
			TestataTelematico = New TestataTelematicoLiquidazioneIva
		Catch ex As Exception
			MsgBox(ex.Message, vbCritical, "Telematico Liquidazioni Iva")
		End Try
	End Sub

	Protected Overrides Sub OnDispose()
		MyBase.OnDispose()
	End Sub

	Property MinimoDebitoIva As Double = 25.82

#Region "Proprietà"


	''' <summary>
	''' Each property in this region reads and writes the matching field of TestataTelematico;
	''' because GetLiquidazioni builds a new header, values set before a load are replaced.
	''' </summary>
	Property CodiceFiscale As String
		Get
			Return TestataTelematico.CodiceFiscale
		End Get
		Set(value As String)
			TestataTelematico.CodiceFiscale = value
		End Set
	End Property

	Property AnnoImposta As Int32
		Get
			Return TestataTelematico.AnnoImposta
		End Get
		Set(value As Int32)
			TestataTelematico.AnnoImposta = value
		End Set
	End Property

	Property PartitaIva As String
		Get
			Return TestataTelematico.PartitaIva
		End Get
		Set(value As String)
			TestataTelematico.PartitaIva = value
		End Set
	End Property

	Property PartitaIvaControllante As String
		Get
			Return TestataTelematico.PartitaIvaControllante
		End Get
		Set(value As String)
			TestataTelematico.PartitaIvaControllante = value
		End Set
	End Property


	Property UltimoMese As Int32
		Get
			Return TestataTelematico.UltimoMese
		End Get
		Set(value As Int32)
			TestataTelematico.UltimoMese = value
		End Set
	End Property

	Property LiquidazioneGruppo As Boolean
		Get
			Return TestataTelematico.LiquidazioneGruppo
		End Get
		Set(value As Boolean)
			TestataTelematico.LiquidazioneGruppo = value
		End Set
	End Property

	Property CFDichiarante As String
		Get
			Return TestataTelematico.CodiceFiscaleDichiarante
		End Get
		Set(value As String)
			TestataTelematico.CodiceFiscaleDichiarante = value
		End Set
	End Property


	Property CodiceCarica As eCodiceCarica
		Get
			Return TestataTelematico.CodiceCarica
		End Get
		Set(value As eCodiceCarica)
			TestataTelematico.CodiceCarica = value
		End Set
	End Property

	Property CodiceFiscaleSocietaDichiarante As String
		Get
			Return TestataTelematico.CodiceFiscaleSocietaDichiarante
		End Get
		Set(value As String)
			TestataTelematico.CodiceFiscaleSocietaDichiarante = value
		End Set
	End Property

	Property FirmaDichiarante As Boolean
		Get
			Return TestataTelematico.FirmaDichiarante
		End Get
		Set(value As Boolean)
			TestataTelematico.FirmaDichiarante = value
		End Set
	End Property

	Property CFIncaricato As String
		Get
			Return TestataTelematico.CFIntermediario
		End Get
		Set(value As String)
			TestataTelematico.CFIntermediario = value
		End Set
	End Property


	Property ImpegnoPresentazione As eImpegnoPresentazione
		Get
			Return TestataTelematico.ImpegnoPresentazione
		End Get
		Set(value As eImpegnoPresentazione)
			TestataTelematico.ImpegnoPresentazione = value
		End Set
	End Property


	Property DataImpegno As DateTime
		Get
			Return TestataTelematico.DataImpegno
		End Get
		Set(value As DateTime)
			TestataTelematico.DataImpegno = value
		End Set
	End Property

	Property FirmaIncaricato As Boolean
		Get
			Return TestataTelematico.FirmaIncaricato
		End Get
		Set(value As Boolean)
			TestataTelematico.FirmaIncaricato = value
		End Set
	End Property


	Property ListaModuli As IList(Of ModuliTelematicoLiquidazioneIva)
		Get
			Return TestataTelematico.ListaModuli
		End Get
		Set(value As IList(Of ModuliTelematicoLiquidazioneIva))
			TestataTelematico.ListaModuli = value
		End Set
	End Property
#End Region

	Private Property TestataTelematico As TestataTelematicoLiquidazioneIva

	''' <summary>
	''' The balance is IvaDovuta - IvaCredito + DebitoPrecedente + InteressiDovuti minus the credit
	''' fields, VersamentiAutoUE and Acconto, cut to 2 decimals by Arrotonda. A positive balance
	''' becomes ImportoDaVersare and a negative one ImportoACredito, with the other set to 0.
	''' Example: 1000 due, 300 prior-period credit and 200 advance give 500 to pay; with 1500 of
	''' credits instead, -700 gives 700 of credit. The credit fields are expected positive, which
	''' GetLiquidazioni ensures by flipping their sign.
	''' </summary>
	Public Function AggiornaImportoDaVersareImportoACredito(item As ModuliTelematicoLiquidazioneIva) As Boolean
		Dim ret As Boolean = False

		Try
			' No amounts are touched when Trimestre is "5" and SubFornitura is not "X"; any
			' exception is swallowed and the method returns False.
			If Not (item.Trimestre = "5" And
				Not item.SubFornitura = "X") Then
				Dim saldo As Double

				saldo = Arrotonda(item.IvaDovuta - item.IvaCredito +
									 item.DebitoPrecedente + item.InteressiDovuti -
									 item.CreditiImposta -
									 item.CreditoPeriodoPrecedente - item.CreditoAnnoPrecedente -
									 item.VersamentiAutoUE - item.Acconto, 2)
				If saldo > 0 Then
					item.ImportoDaVersare = saldo
					item.ImportoACredito = 0
				ElseIf saldo < 0 Then
					item.ImportoDaVersare = 0
					item.ImportoACredito = Math.Abs(saldo)
				Else
					item.ImportoDaVersare = 0
					item.ImportoACredito = 0
				End If
			End If

		Catch ex As Exception
			Return False
		End Try

		Return ret
	End Function


#Region "Metodi"

	''' <summary>
	''' Each data row of FileInput becomes one module, read from fields 17-33 (and 36 when present)
	''' and kept in file order. The first data row also fills the header from fields 0-15. When
	''' FileInput is empty or the file is missing, the result is a new empty header and list, still
	''' with OK. No Try is used, so a short row or a non-numeric amount raises an exception to the
	''' caller.
	''' </summary>
	Public Function GetLiquidazioni(PrmAnnoLiquidazione As Int32, PrmTrimestreLiquidazione As Int32) As eResult

		' Replaced on every call, so a second load does not append to the first.
		TestataTelematico = New TestataTelematicoLiquidazioneIva
		TestataTelematico.ListaModuli = New List(Of ModuliTelematicoLiquidazioneIva)

		If Not String.IsNullOrEmpty(FileInput) And File.Exists(FileInput) Then
			Using SR As StreamReader = New StreamReader(FileInput)
			Dim riga As String()

			While Not SR.EndOfStream
				riga = SR.ReadLine().Split(New Char() {";"c})
				' A row whose first field is CODICEFISCALE, in any letter case, is a column-title
				' row and is skipped, and so is a blank line.
				If riga.Length > 1 AndAlso Not riga(0).ToUpper = "CODICEFISCALE" Then
					' Only the first data row sets the header, since CodiceFiscale is no longer
					' empty afterwards; header fields in later rows are ignored unless the first
					' row's code field was blank.
					If String.IsNullOrEmpty(TestataTelematico.CodiceFiscale) Then
						TestataTelematico.CodiceFiscale = riga(0).Trim
						TestataTelematico.AnnoImposta = CInt(riga(1).Trim)
						TestataTelematico.PartitaIva = riga(2).Trim
						TestataTelematico.PartitaIvaControllante = riga(3).Trim

						' A blank field leaves UltimoMese at the new header's value; fields 5, 9
						' and 15 are flags, true for any non-blank text.
						If Not String.IsNullOrEmpty(riga(4).Trim) Then
							TestataTelematico.UltimoMese = CInt(riga(4).Trim)
						End If
						If String.IsNullOrEmpty(riga(5).Trim) Then
							TestataTelematico.LiquidazioneGruppo = False
						Else
							TestataTelematico.LiquidazioneGruppo = True
						End If
						TestataTelematico.CodiceFiscaleDichiarante = riga(6).Trim
						' CodiceCarica is taken only when the field is a number defined in
						' eCodiceCarica; anything else keeps the header's default.
						If Not String.IsNullOrEmpty(riga(7).Trim) AndAlso IsNumeric(riga(7).Trim) AndAlso [Enum].IsDefined(GetType(eCodiceCarica), CInt(riga(7).Trim)) Then
							TestataTelematico.CodiceCarica = riga(7).Trim
						End If
						TestataTelematico.CodiceFiscaleSocietaDichiarante = riga(8).Trim

						If String.IsNullOrEmpty(riga(9).Trim) Then
							TestataTelematico.FirmaDichiarante = False
						Else
							TestataTelematico.FirmaDichiarante = True
						End If
						TestataTelematico.CFIntermediario = riga(10).Trim
						If Not String.IsNullOrEmpty(riga(11).Trim) Then
							TestataTelematico.ImpegnoPresentazione = CInt(riga(11).Trim)
						End If

						' Fields 12, 13 and 14 are day, month and year; if any is blank the
						' commitment date becomes today, and an impossible combination makes the
						' DateTime constructor throw.
						If Not (String.IsNullOrEmpty(riga(12).Trim) Or
							String.IsNullOrEmpty(riga(13).Trim) Or
							String.IsNullOrEmpty(riga(14).Trim)) Then
							TestataTelematico.DataImpegno = New DateTime(CInt(riga(14).Trim), CInt(riga(13).Trim), CInt(riga(12).Trim))
						Else
							TestataTelematico.DataImpegno = Today.Date
						End If

						If String.IsNullOrEmpty(riga(15).Trim) Then
							TestataTelematico.FirmaIncaricato = False
						Else
							TestataTelematico.FirmaIncaricato = True
						End If
					End If
					Dim moduloTemp As New ModuliTelematicoLiquidazioneIva

					' A non-blank month in field 17 makes a monthly module; otherwise field 18
					' gives the quarter. Quarters 4 and 5 both end as Trimestre "4" for printing
					' and TrimestreTelematico "5" for the XML. Any other quarter, such as "3", is
					' copied to both unchanged.
					If Not String.IsNullOrEmpty(riga(17).Trim) Then
						moduloTemp.Mese = riga(17).Trim
						moduloTemp.Trimestre = String.Empty
					Else
						moduloTemp.Trimestre = riga(18).Trim
						moduloTemp.Mese = String.Empty
						moduloTemp.TrimestreTelematico = riga(18).Trim
						If moduloTemp.Trimestre = "4" Then
							moduloTemp.TrimestreTelematico = "5"
						End If
						If moduloTemp.Trimestre = "5" Then
							moduloTemp.Trimestre = "4"
						End If
					End If

					If Not String.IsNullOrEmpty(riga(19).Trim) Then moduloTemp.SubFornitura = "X"

					' Only the numbers 0, 1 and 9 are kept as written; any other number, text or
					' blank becomes Nessuno.
					If Not String.IsNullOrEmpty(riga(20).Trim) AndAlso IsNumeric(riga(20).Trim) Then
						If CDbl(riga(20).Trim) = eTelematicoLiquidazioneIvaEventiEccezionali.Nessuno Or CDbl(riga(20).Trim) = eTelematicoLiquidazioneIvaEventiEccezionali.VittimeRichiesteEstorsive Or CDbl(riga(20).Trim) = eTelematicoLiquidazioneIvaEventiEccezionali.Altri Then
							moduloTemp.EventiEccezionali = riga(20).Trim
						Else
							moduloTemp.EventiEccezionali = eTelematicoLiquidazioneIvaEventiEccezionali.Nessuno
						End If
					Else
						moduloTemp.EventiEccezionali = eTelematicoLiquidazioneIvaEventiEccezionali.Nessuno
					End If

					' Amounts go through CDbl, so they follow the current culture's decimal
					' separator, and a blank field throws.
					moduloTemp.TotaleOperazioniAttive = CDbl(riga(21).Trim)
					moduloTemp.TotaleOperazioniPassive = CDbl(riga(22).Trim)
					moduloTemp.IvaEsigibile = CDbl(riga(23).Trim)
					moduloTemp.IvaDetratta = CDbl(riga(24).Trim)
					moduloTemp.IvaDovuta = CDbl(riga(25).Trim)
					moduloTemp.IvaCredito = CDbl(riga(26).Trim)
					' Credit fields are stored positive whatever sign the file uses, because the
					' balance formula subtracts them.
					If moduloTemp.IvaCredito < 0 Then moduloTemp.IvaCredito *= -1

					moduloTemp.DebitoPrecedente = CDbl(riga(27).Trim)
					moduloTemp.CreditoPeriodoPrecedente = CDbl(riga(28).Trim)

					If moduloTemp.CreditoPeriodoPrecedente < 0 Then moduloTemp.CreditoPeriodoPrecedente *= -1

					moduloTemp.CreditoAnnoPrecedente = CDbl(riga(29).Trim)
					If moduloTemp.CreditoAnnoPrecedente < 0 Then moduloTemp.CreditoAnnoPrecedente *= -1
					moduloTemp.VersamentiAutoUE = CDbl(riga(30).Trim)
					moduloTemp.CreditiImposta = CDbl(riga(31).Trim)
					If moduloTemp.CreditiImposta < 0 Then moduloTemp.CreditiImposta *= -1
					' Interest in field 32 is read only for quarterly modules; monthly ones keep
					' the default.
					If Not moduloTemp.Trimestre = String.Empty Then
						moduloTemp.InteressiDovuti = CDbl(riga(32).Trim)
					End If
					moduloTemp.Acconto = CDbl(riga(33).Trim)

					' Field 36, written next to the advance in the XML, is read only when the row
					' has at least 37 fields.
					If riga.Count > 36 Then
						moduloTemp.MetodoUtilizzato = riga(36).Trim
					End If

					' Totals are computed before the module joins the list, so the print and XML
					' methods read finished amounts.
					AggiornaImportoDaVersareImportoACredito(moduloTemp)

					TestataTelematico.ListaModuli.Add(moduloTemp)

				End If
			End While
			End Using

		End If

		Return eResult.OK

	End Function


	''' <summary>
	''' Il frontespizio del modello da stampare: i flag come "X", la data dell'impegno in giorno, mese e
	''' anno, i codici come numeri, vuoto cio' che non e' impostato.
	''' </summary>
	Public Function GetFrontespizioPrint() As IList(Of FrontespizioTelematicoIvaPrint)
		' Date.MinValue is the DateTime default and means no commitment date, so all three date
		' parts print blank; ImpegnoPresentazione 0 is blank because no member has that value.
		Dim parteDataImpegno = Function(formato As String) If(DataImpegno = Date.MinValue, String.Empty, DataImpegno.ToString(formato))
		Return New List(Of FrontespizioTelematicoIvaPrint) From {New FrontespizioTelematicoIvaPrint With {
			.CodiceFiscale = CodiceFiscale,
			.AnnoImposta = AnnoImposta,
			.PartitaIva = PartitaIva,
			.PartitaIvaControllante = PartitaIvaControllante,
			.UltMese = If(UltimoMese = 0, String.Empty, UltimoMese.ToString()),
			.LiqGruppo = If(LiquidazioneGruppo, "X", String.Empty),
			.CodFisDichiarante = CFDichiarante,
			.CodCarica = If(CodiceCarica = eCodiceCarica.Nessuno, String.Empty, CInt(CodiceCarica).ToString()),
			.CodFisSocDic = CodiceFiscaleSocietaDichiarante,
			.Firma = If(FirmaDichiarante, "X", String.Empty),
			.CodFisIncaricato = CFIncaricato,
			.ImpegnoPres = If(ImpegnoPresentazione = 0, String.Empty, CInt(ImpegnoPresentazione).ToString()),
			.GgDataImp = parteDataImpegno("dd"),
			.MmDataImp = parteDataImpegno("MM"),
			.AaDataImp = parteDataImpegno("yyyy"),
			.FirmaIncaricato = If(FirmaIncaricato, "X", String.Empty)}}
	End Function

	''' <summary>
	''' I moduli da stampare, numerati da 1 nell'ordine della lista, con i righi VP1-VP14.
	''' </summary>
	Public Function GetModuliPrint() As IList(Of ModuliTelematicoIvaPrint)
		' Numbering uses the Select index, so reordering ListaModuli renumbers the modules; an
		' EventiEccezionali of "0" prints blank, just as campo omits it from the XML.
		Return ListaModuli.Select(Function(m, i) New ModuliTelematicoIvaPrint With {
			.CodiceFiscale = CodiceFiscale,
			.ModuloNumero = i + 1,
			.VP1Mese = m.Mese,
			.VP1Trimestre = m.Trimestre,
			.SubFornitura = m.SubFornitura,
			.EventiEccezionali = If(m.EventiEccezionali = "0", String.Empty, m.EventiEccezionali),
			.VP2 = m.TotaleOperazioniAttive,
			.VP3 = m.TotaleOperazioniPassive,
			.VP4 = m.IvaEsigibile,
			.VP5 = m.IvaDetratta,
			.VP6Dovuta = m.IvaDovuta,
			.VP6Credito = m.IvaCredito,
			.VP7 = m.DebitoPrecedente,
			.VP8 = m.CreditoPeriodoPrecedente,
			.VP9 = m.CreditoAnnoPrecedente,
			.VP10 = m.VersamentiAutoUE,
			.VP11 = m.CreditiImposta,
			.VP12 = m.InteressiDovuti,
			.VP13 = m.Acconto,
			.VP14Versare = m.ImportoDaVersare,
			.VP14Credito = m.ImportoACredito}).ToList()
	End Function


	''' <summary>
	''' Scrive la testata e i moduli caricati come file telematico della comunicazione delle
	''' liquidazioni periodiche IVA; gli elementi vuoti sono omessi.
	''' </summary>
	Public Function ScriviTelematico(ByVal PrmFileOutput As String) As eResult
		' Any failure while building or saving, such as an unwritable path, returns GenericError
		' instead of throwing.
		Try
			Dim iv As XNamespace = "urn:www.agenziaentrate.gov.it:specificheTecniche:sco:ivp"
			' Un valore vuoto o zero omette l'elemento; gli importi hanno due decimali con la virgola.
			Dim campo = Function(nome As String, valore As Object) If(valore Is Nothing OrElse valore.ToString() = "" OrElse valore.ToString() = "0", Nothing, New XElement(iv + nome, valore))
			' importo drops anything under 0.01, negatives included, and formats with it-IT:
			' 1234.5 becomes 1234,50, with no thousands separator. So only one of each paired
			' difference survives. IvaDovuta 800 with IvaCredito 0 writes IvaDovuta 800,00 and
			' omits IvaCredito; equal values omit both. Children that are Nothing are skipped by
			' XElement, so element order follows argument order. Metodo precedes Acconto and
			' appears only with an advance of at least 0.01.
			Dim importo = Function(nome As String, valore As Double) If(valore < 0.01, Nothing, New XElement(iv + nome, valore.ToString("0.00", Globalization.CultureInfo.GetCultureInfo("it-IT"))))

			' Because campo omits "0", an unset AnnoImposta or UltimoMese disappears, and so do a
			' false LiquidazioneGruppo and the CodiceCarica forced to 0 by a blank CFDichiarante.
			' FirmaDichiarazione is built directly, so it is always present as 1 or 0.
			Dim frontespizio As New XElement(iv + "Frontespizio",
				campo("CodiceFiscale", CodiceFiscale),
				campo("AnnoImposta", AnnoImposta),
				campo("PartitaIVA", PartitaIva),
				campo("PIVAControllante", PartitaIvaControllante),
				campo("UltimoMese", UltimoMese),
				campo("LiquidazioneGruppo", If(LiquidazioneGruppo, 1, 0)),
				campo("CFDichiarante", CFDichiarante),
				campo("CodiceCaricaDichiarante", If(String.IsNullOrEmpty(CFDichiarante), 0, CInt(CodiceCarica))),
				campo("CodiceFiscaleSocieta", CodiceFiscaleSocietaDichiarante),
				New XElement(iv + "FirmaDichiarazione", If(FirmaDichiarante, 1, 0)))
			' The intermediary's elements are written only when CFIncaricato is set; the date goes
			' out as eight digits, day, month, year, and a false FirmaIncaricato is omitted.
			If Not String.IsNullOrEmpty(CFIncaricato) Then
				frontespizio.Add(campo("CFIntermediario", CFIncaricato),
					campo("ImpegnoPresentazione", CInt(ImpegnoPresentazione)),
					campo("DataImpegno", DataImpegno.ToString("ddMMyyyy")),
					campo("FirmaIntermediario", If(FirmaIncaricato, 1, 0)))
			End If

			' IvaDovuta o IvaCredito, ImportoDaVersare o ImportoACredito secondo il segno della differenza.
			Dim datiContabili As New XElement(iv + "DatiContabili",
				ListaModuli.Select(Function(m, i) New XElement(iv + "Modulo",
					New XElement(iv + "NumeroModulo", i + 1),
					campo("Mese", m.Mese),
					campo("Trimestre", m.TrimestreTelematico),
					campo("Subfornitura", If(m.SubFornitura = "X", 1, 0)),
					campo("EventiEccezionali", m.EventiEccezionali),
					importo("TotaleOperazioniAttive", m.TotaleOperazioniAttive),
					importo("TotaleOperazioniPassive", m.TotaleOperazioniPassive),
					importo("IvaEsigibile", m.IvaEsigibile),
					importo("IvaDetratta", m.IvaDetratta),
					importo("IvaDovuta", m.IvaDovuta - m.IvaCredito),
					importo("IvaCredito", m.IvaCredito - m.IvaDovuta),
					importo("DebitoPrecedente", m.DebitoPrecedente),
					importo("CreditoPeriodoPrecedente", m.CreditoPeriodoPrecedente),
					importo("CreditoAnnoPrecedente", m.CreditoAnnoPrecedente),
					importo("VersamentiAutoUE", m.VersamentiAutoUE),
					importo("CreditiImposta", m.CreditiImposta),
					importo("InteressiDovuti", m.InteressiDovuti),
					If(m.Acconto < 0.01, Nothing, campo("Metodo", m.MetodoUtilizzato)),
					importo("Acconto", m.Acconto),
					importo("ImportoDaVersare", m.ImportoDaVersare - m.ImportoACredito),
					importo("ImportoACredito", m.ImportoACredito - m.ImportoDaVersare))))

			' The root binds the iv prefix to the namespace and declares a ds prefix; Intestazione
			' and Comunicazione carry fixed values. Save writes to PrmFileOutput, replacing any
			' existing file.
			Dim fornitura As New XDocument(New XDeclaration("1.0", "UTF-8", Nothing),
				New XElement(iv + "Fornitura",
					New XAttribute(XNamespace.Xmlns + "iv", iv),
					New XAttribute(XNamespace.Xmlns + "ds", "http://www.w3.org/2000/09/xmldsig#"),
					New XElement(iv + "Intestazione", New XElement(iv + "CodiceFornitura", "IVP18")),
					New XElement(iv + "Comunicazione", New XAttribute("identificativo", "00001"), frontespizio, datiContabili)))
			fornitura.Save(PrmFileOutput)
		Catch ex As Exception
			Return eResult.GenericError
		End Try

		Return eResult.OK
	End Function


	''' <summary>
	''' Truncates toward zero to a multiple of a step, which is 10^-PrmNumDec or, when given,
	''' PrmImportoArrotondamento converted to Decimal. Example: 12.345 with 2 decimals is 1234.5
	''' steps, truncated to 1234, so 12.34; -12.345 gives -12.34. With a step of 0.5, 7.3 is 14.6
	''' steps, so 7.0. A zero step returns the value unchanged.
	''' </summary>
	Public Function Arrotonda(ByVal PrmValoreDaArrotondare As Double, ByVal PrmNumDec As Integer, Optional ByVal PrmImportoArrotondamento As Object = Nothing) As Double

		Dim stepArrotondamento As Decimal
		Dim f As Long
		Dim segno As Integer
		Dim resto As Decimal
		Dim valoreadattato As Decimal
		Dim sogliaArrotondamento As Decimal
		Dim returnVal As Double
		Dim lp_valore As Decimal

		'copy PrmValoreDaArrotondare into lp_valore
		lp_valore = New Decimal(PrmValoreDaArrotondare)
		sogliaArrotondamento = New Decimal(0)
		If PrmImportoArrotondamento IsNot Nothing Then
			'N.B.: Il limite che PrmImportoArrotondamento/10 deve soddisfare è:
			'-per gli importi inferiori a 1 cent cioè:
			'sogliaArrotondamento<.01 :PrmImportoArrotondamento/10>.01 e quindi
			'PrmImportoArrotondamento>.1 da cui segue che PrmImportoArrotondamento>=.1
			'-per gli importi compresi tra 1 cent e 99.99 euro cioè
			'.01<=sogliaArrotondamento<=99.99: PrmImportoArrotondamento/10>=.01 e quindi
			'PrmImportoArrotondamento>=.1

			sogliaArrotondamento = PrmImportoArrotondamento

		Else
			stepArrotondamento = New Decimal(1.0 / (10 ^ PrmNumDec))

			sogliaArrotondamento = stepArrotondamento
		End If
		If sogliaArrotondamento = 0 Then
			returnVal = CDbl(lp_valore)
		Else
			'1)Separo il segno algebrico del "PrmValoreDaArrotondare" dalla sua mantissa e lo conservo in una var.: "segno"
			'2)In "f" arrotondo quanto più è possibile a "valore", quanto cioè è possibile senza eccedere:  f<=valore.
			'3)Assegno a "resto" il modulo del resto:  (lp_valore - f*stepArrotondamento) che è sempre positivo essendo   
			'  minore di stepArrotondamento. Impostando "resto"positivo mi assicuro che la funzione di 
			'  troncamento dell'ultima istruzione esegua un troncamento per difetto.
			'4)In "valoreadattato" riporto il segno algebrico precedentemente separato al "valore" e lo 
			'  restituisco come val. di ritorno
			If 0 > lp_valore Then
				segno = -1
			Else
				segno = +1
			End If
			lp_valore = lp_valore * segno
			' The quotient is rounded to 15 places first, so one lying within that distance below
			' a whole number counts as that number and is not truncated a full step lower.
			f = Math.Truncate(Math.Round(lp_valore / sogliaArrotondamento, 15))
			resto = (lp_valore) Mod (sogliaArrotondamento)
			valoreadattato = (segno * f * sogliaArrotondamento)
			returnVal = CDbl(valoreadattato)
		End If
		Arrotonda = returnVal
	End Function


	''' <summary>
	''' Blank input counts as valid, and all-numeric input is checked by CheckupPartitaIva.
	''' Otherwise the code must be 16 characters, positions 1-15 must be A-Z or 0-9, and the last
	''' character must equal the computed check letter. Exit Function returns False because the
	''' result is still unassigned at that point.
	''' </summary>
	Function CheckupFiscalCode(ByVal PrmCodice As String) As Boolean

		Dim codiceCorretto As Boolean
		Dim tabOddVal As Integer() = {1, 0, 5, 7, 9, 13, 15, 17, 19, 21, 2, 4, _
		 18, 20, 11, 3, 6, 8, 12, 14, 16, 10, 22, 25, 24, 23}
		Dim ch As String
		Dim valore As Decimal
		Dim checkOdd As Integer
		Dim checkEven As Integer
		Dim j As Integer
		Dim checkDigit As Decimal


		PrmCodice = UCase(Trim(PrmCodice))


		If IsNumeric(PrmCodice) Then
			codiceCorretto = CheckupPartitaIva(PrmCodice)
		Else
			If PrmCodice.Trim.Length = 0 Then 'lasciando il campo vuoto facendo ricerca non devo mandare l'avviso di un codice fiscale errato
				codiceCorretto = True
			Else
				If PrmCodice.Trim.Length <> 16 Then
					codiceCorretto = False
					Exit Function
				End If
				checkDigit = Asc(Right(PrmCodice, 1))

				checkOdd = 0
				' Positions 2, 4, ..., 14 add their plain value: 0-9 for digits, 0-25 for letters
				' counted from A.
				For j = 2 To 14 Step 2
					ch = Mid(PrmCodice, j, 1)
					valore = Asc(ch)
					If valore >= Asc("0") And valore <= Asc("9") Then
						valore = valore - Asc("0")
					ElseIf valore >= Asc("A") And valore <= Asc("Z") Then
						valore = valore - Asc("A")
					Else
						codiceCorretto = False
						Exit Function
					End If
					checkOdd = checkOdd + valore
				Next
				checkEven = 0
				' Positions 1, 3, ..., 15 instead add the tabOddVal entry indexed by that same
				' value.
				For j = 1 To 15 Step 2
					ch = Mid(PrmCodice, j, 1)
					valore = Asc(ch)
					If valore >= Asc("0") And valore <= Asc("9") Then
						valore = valore - Asc("0")
						valore = tabOddVal(valore)
					ElseIf valore >= Asc("A") And valore <= Asc("Z") Then
						valore = valore - Asc("A")
						valore = tabOddVal(valore)
					Else
						codiceCorretto = False
						Exit Function
					End If
					checkEven = checkEven + valore
				Next
				' The sum modulo 26 gives the expected letter counted from A: a total of 30 gives
				' 4, so the 16th character must be E.
				valore = (checkOdd + checkEven) Mod 26
				If valore + Asc("A") <> checkDigit Then
					codiceCorretto = False
				Else
					codiceCorretto = True
				End If
			End If
		End If
		CheckupFiscalCode = codiceCorretto
	End Function


	''' <summary>
	''' An 11-digit number is valid when its last digit equals a check computed from the first ten.
	''' Digits at positions 2-10 are doubled and reduced by 9 when the result is 10 or more. Digits
	''' at positions 1-9 are added as they are, and the check is (10 - total Mod 10) Mod 10.
	''' Example: a doubled 7 gives 14, counted as 5; a total of 43 needs check digit 7, and a total
	''' of 40 needs 0.
	''' </summary>
	Function CheckupPartitaIva(ByVal PrmCodice As String) As Boolean
		If (Not IsNumeric(PrmCodice)) OrElse _
		  PrmCodice.Trim.Length <> 11 Then
			CheckupPartitaIva = False
		Else
			Dim checkDigits As Integer
			Dim val As Integer
			Dim j As Integer
			Dim checkOdd As Integer
			Dim checkEven As Integer

			checkDigits = CInt(Right(PrmCodice.Trim, 1))


			val = 0
			For j = 2 To 10 Step 2
				checkOdd = CInt(Mid(PrmCodice.Trim, j, 1)) * 2
				If checkOdd >= 10 Then checkOdd = checkOdd - 9
				val = val + checkOdd
			Next


			checkEven = 0
			For j = 1 To 9 Step 2
				checkOdd = CInt(Mid(PrmCodice.Trim, j, 1))
				checkEven = checkEven + checkOdd
			Next


			checkOdd = val + checkEven
			checkOdd = (10 - checkOdd Mod 10) Mod 10

			If checkOdd <> checkDigits Then
				CheckupPartitaIva = False
			Else
				CheckupPartitaIva = True
			End If
		End If
	End Function

#End Region

End Class
