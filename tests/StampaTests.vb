''' <summary>
''' The communication form as the page's print command makes it, through the program's print logic.
''' </summary>
Public Class StampaTests

    <Fact>
    Public Sub TheFormPrintsTheCoverAndEachModuleOnTheChosenPrinter()
        Dim logic = Carica(Gennaio, QuartoTrimestre)
        Dim printer = "Stampante" & Guid.NewGuid().ToString("N")
        Using print As New TelematicoLiquidazioneIvaLogicPrint(logic.GetFrontespizioPrint(), logic.GetModuliPrint(), "Titolo", printer, 2)
            Assert.True(CBool(print.ActionPrint.Execute(Nothing)))
            print.ReportProvider.PrintReport(False, 0, 0)
        End Using

        Dim printed = File.ReadAllLines(Path.Combine(Path.GetTempPath(), printer & ".prn"))
        Assert.Equal(2, printed.Count(Function(l) l = "Report ComunicazioneModelloLiquidazioneIva"))
        Assert.Equal(2, printed.Count(Function(l) l = "CodiceFiscale=RSSMRA80A01H501U; AnnoImposta=2018; PartitaIva=01234567897; PartitaIvaControllante=; UltMese=12; LiqGruppo=; " &
            "CodFisDichiarante=BNCLRA85M41F205C; CodCarica=1; CodFisSocDic=; Firma=X; CodFisIncaricato=12345678903; ImpegnoPres=1; GgDataImp=15; MmDataImp=02; AaDataImp=2019; FirmaIncaricato=X"))
        Assert.Equal(2, printed.Count(Function(l) l.Contains("ModuloNumero=1; VP1Mese=1;") AndAlso l.Contains("; VP2=1234,56; ") AndAlso l.EndsWith("VP14Credito=0; VP14Versare=120")))
        Assert.Equal(2, printed.Count(Function(l) l.Contains("ModuloNumero=2; VP1Mese=; VP1Trimestre=4;") AndAlso l.Contains("; VP13=100; ") AndAlso l.EndsWith("VP14Credito=380; VP14Versare=0")))
    End Sub

    <Fact>
    Public Sub ThePrintListsFollowTheHeaderAndTheModules()
        Dim logic = Carica(Gennaio, QuartoTrimestre)
        Dim cover = logic.GetFrontespizioPrint().Single()
        Assert.Equal({"12", "", "1", "X", "1", "15", "02", "2019", "X"}, {cover.UltMese, cover.LiqGruppo, cover.CodCarica, cover.Firma, cover.ImpegnoPres, cover.GgDataImp, cover.MmDataImp, cover.AaDataImp, cover.FirmaIncaricato})

        Dim moduli = logic.GetModuliPrint()
        Assert.Equal({1, 2}, moduli.Select(Function(m) m.ModuloNumero))
        Assert.Equal({"1", "", "", ""}, {moduli(0).VP1Mese, moduli(0).VP1Trimestre, moduli(0).SubFornitura, moduli(0).EventiEccezionali})
        Assert.Equal({120.0, 0.0, 120.0, 0.0}, {moduli(0).VP6Dovuta, moduli(0).VP6Credito, moduli(0).VP14Versare, moduli(0).VP14Credito})
        Assert.Equal({"", "4", "X", "9"}, {moduli(1).VP1Mese, moduli(1).VP1Trimestre, moduli(1).SubFornitura, moduli(1).EventiEccezionali})
        Assert.Equal({0.0, 240.0, 0.0, 380.0}, {moduli(1).VP6Dovuta, moduli(1).VP6Credito, moduli(1).VP14Versare, moduli(1).VP14Credito})

        Dim empty = New TelematicoLiquidazioneIvaLogic().GetFrontespizioPrint().Single()
        Assert.Equal({"", "", "", "", "", "", ""}, {empty.UltMese, empty.LiqGruppo, empty.CodCarica, empty.Firma, empty.ImpegnoPres, empty.GgDataImp, empty.AaDataImp})
    End Sub

End Class
