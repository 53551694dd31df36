' Common.FileInput is shared by every test that loads a settlement, so the test classes run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Writes a settlement CSV as the host program does and loads it through the program's logic.
''' </summary>
Friend Module Liquidazioni

    Friend Const Titoli As String = "CodiceFiscale;Anno;PartitaIva;PartitaIvaControllante;UltimoMese;LiquidazioneGruppo;CFDichiarante;CodiceCarica;CFSocieta;Firma;CFIntermediario;Impegno;Giorno;Mese;Anno;FirmaIntermediario;;" &
        "Mese;Trimestre;SubFornitura;EventiEccezionali;Attive;Passive;Esigibile;Detratta;Dovuta;Credito;DebitoPrec;CreditoPeriodoPrec;CreditoAnnoPrec;AutoUE;CreditiImposta;Interessi;Acconto;;;Metodo"
    Friend Const Testata As String = "RSSMRA80A01H501U;2018;01234567897;;12;;BNCLRA85M41F205C;1;;X;12345678903;1;15;02;2019;X;;"
    ''' <summary>A later row's header columns, which the logic ignores.</summary>
    Friend Const AltraTestata As String = "BNCLRA85M41F205C;2017;12345678903;;;X;;;;;;;;;;;;"
    Friend Const Gennaio As String = "1;;;;1234,56;800,00;220,00;100,00;120,00;0;0;0;0;0;0;5,00;0;;;1"
    Friend Const QuartoTrimestre As String = ";4;X;9;3000,00;2500,00;660,00;900,00;0;-240,00;0;-50,00;0;0;0;10,00;100,00;;;2"

    Friend Function Carica(ParamArray moduli As String()) As TelematicoLiquidazioneIvaLogic
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("it-IT")
        Common.FileInput = Path.GetTempFileName()
        File.WriteAllLines(Common.FileInput, {Titoli}.Concat(moduli.Select(Function(m, i) If(i = 0, Testata, AltraTestata) & m)))
        Dim logic As New TelematicoLiquidazioneIvaLogic
        Assert.Equal(eResult.OK, logic.GetLiquidazioni(2018, 4))
        Return logic
    End Function

End Module
