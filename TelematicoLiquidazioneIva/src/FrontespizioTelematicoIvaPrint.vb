''' <summary>
''' Pure data holder made of sixteen Overridable auto-properties with no logic. Every value is a
''' String except AnnoImposta, which is a Short. GgDataImp, MmDataImp and AaDataImp are kept as
''' three separate strings rather than as one date value, so any formatting or checking of them
''' happens outside this class.
''' </summary>
Public Class FrontespizioTelematicoIvaPrint
    Public Overridable Property CodiceFiscale As String
    Public Overridable Property AnnoImposta As Short
    Public Overridable Property PartitaIva As String
    Public Overridable Property PartitaIvaControllante As String
    Public Overridable Property UltMese As String
    Public Overridable Property LiqGruppo As String
    Public Overridable Property CodFisDichiarante As String
    Public Overridable Property CodCarica As String
    Public Overridable Property CodFisSocDic As String
    Public Overridable Property Firma As String
    Public Overridable Property CodFisIncaricato As String
    Public Overridable Property ImpegnoPres As String
    Public Overridable Property GgDataImp As String
    Public Overridable Property MmDataImp As String
    Public Overridable Property AaDataImp As String
    Public Overridable Property FirmaIncaricato As String
End Class
