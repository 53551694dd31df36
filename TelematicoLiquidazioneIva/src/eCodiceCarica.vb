' Lists the roles a signer can hold in a declaration. Each member's Description attribute carries
' its Italian label, which can be read through DescriptionAttribute by reflection.
Imports System.ComponentModel

Public Enum eCodiceCarica

    ''' <summary>
    ''' Nessuno is 0, which is also the default value of an uninitialized field of this type.
    ''' </summary>
    <Description("Nessuna")>
    Nessuno
    <Description("Rappresentante legale, negozionale o di fatto, socio amministratore")>
    RappresentanteLegale
    <Description("Rappresentante di minore, inabilitato o interdetto, ovvero curatore eredità giacente, amministratore dell''eredità")>
    RappresentanteDiMinore
    <Description("Curatore fallimentare")>
    CuratoreFallimentare
    <Description("Commissario liquidatore")>
    CommissarioLiquidatore
    <Description("Commissario giudiziale")>
    CommissarioGiudiziale
    <Description("Rappresentate fiscale di soggetto non residente")>
    RappresentanteFiscaleSoggettoNonResidente
    <Description("Erede")>
    Erede
    <Description("Liquidatore - liquidazione volontaria")>
    Liquidatore
    <Description("Soggetto tenuto a presentare dichiarazione in caso di operazioni straordinarie")>
    SoggettoDichiarazioneOperazioniStraordinarie
    ''' <summary>
    ''' Numbering skips 10: the members above count from 0 up to 9, this one is 11, and the ones
    ''' below continue from 12 to 15.
    ''' </summary>
    <Description("Soggetto esercente l''attività tutoria del minore o interdetto in relazione alla funzione istituzionale rivestita")>
    SoggettoAttivitaTutoria = 11
    <Description("Liquidatore - liquidazione volontaria di ditta individuale periodo ante messa in liquidazione")>
    LiquidatorePerLiquidazioneVolontaria
    <Description("Amministratore di condominio")>
    AmministratoreDiCondominio
    <Description("Soggetto che sottoscrive la dichiarazione per conto di una pubblica amministrazione")>
    RappresentantePubblicaAmministrazione
    <Description("Commissario liquidatore di una pubblica amministrazione")>
    LiquidatorePubblicaAmministrazione
End Enum
