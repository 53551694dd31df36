''' <summary>
''' The telematic file that the page's command writes to FILEOUTPUT, through the program's logic.
''' </summary>
Public Class TelematicoTests

    Private ReadOnly iv As XNamespace = "urn:www.agenziaentrate.gov.it:specificheTecniche:sco:ivp"

    Private Function Campi(element As XElement) As String()
        Return element.Elements().Select(Function(e) e.Name.LocalName & "=" & e.Value).ToArray()
    End Function

    <Fact>
    Public Sub TheFileHoldsTheCoverAndOneModuleAPeriod()
        Dim logic = Carica(Gennaio, QuartoTrimestre)
        Dim file = Path.GetTempFileName()
        Assert.Equal(eResult.OK, logic.ScriviTelematico(file))

        Dim fornitura = XElement.Load(file)
        Assert.Equal(iv + "Fornitura", fornitura.Name)
        Assert.Equal("iv", fornitura.GetPrefixOfNamespace(iv))
        Assert.Equal("http://www.w3.org/2000/09/xmldsig#", fornitura.GetNamespaceOfPrefix("ds").NamespaceName)
        Assert.Equal({"CodiceFornitura=IVP18"}, Campi(fornitura.Element(iv + "Intestazione")))

        Dim comunicazione = fornitura.Element(iv + "Comunicazione")
        Assert.Equal("00001", comunicazione.@identificativo)
        Assert.Equal({"CodiceFiscale=RSSMRA80A01H501U", "AnnoImposta=2018", "PartitaIVA=01234567897", "UltimoMese=12", "CFDichiarante=BNCLRA85M41F205C",
                      "CodiceCaricaDichiarante=1", "FirmaDichiarazione=1", "CFIntermediario=12345678903", "ImpegnoPresentazione=1", "DataImpegno=15022019", "FirmaIntermediario=1"},
                     Campi(comunicazione.Element(iv + "Frontespizio")))

        Dim moduli = comunicazione.Element(iv + "DatiContabili").Elements(iv + "Modulo").ToList()
        Assert.Equal({"NumeroModulo=1", "Mese=1", "TotaleOperazioniAttive=1234,56", "TotaleOperazioniPassive=800,00", "IvaEsigibile=220,00", "IvaDetratta=100,00",
                      "IvaDovuta=120,00", "ImportoDaVersare=120,00"}, Campi(moduli(0)))
        Assert.Equal({"NumeroModulo=2", "Trimestre=5", "Subfornitura=1", "EventiEccezionali=9", "TotaleOperazioniAttive=3000,00", "TotaleOperazioniPassive=2500,00",
                      "IvaEsigibile=660,00", "IvaDetratta=900,00", "IvaCredito=240,00", "CreditoPeriodoPrecedente=50,00", "InteressiDovuti=10,00",
                      "Metodo=2", "Acconto=100,00", "ImportoACredito=380,00"}, Campi(moduli(1)))
    End Sub

End Class
