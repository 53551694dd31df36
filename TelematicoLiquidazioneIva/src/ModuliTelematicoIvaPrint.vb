''' <summary>
''' Pure data holder of Overridable auto-properties with no logic. It has a String CodiceFiscale, an
''' Int32 ModuloNumero and four other String fields, followed by fifteen Double amounts from VP2 to
''' VP14. VP6 and VP14 are each split into two Double properties, Dovuta/Credito and
''' Credito/Versare, instead of holding one signed value.
''' </summary>
Public Class ModuliTelematicoIvaPrint
    Public Overridable Property CodiceFiscale As String
    Public Overridable Property ModuloNumero As Int32
    Public Overridable Property VP1Mese As String
    Public Overridable Property VP1Trimestre As String
    Public Overridable Property SubFornitura As String
    Public Overridable Property EventiEccezionali As String

    ' Liquidazione dell'imposta
    Public Overridable Property VP2 As Double
    Public Overridable Property VP3 As Double
    Public Overridable Property VP4 As Double
    Public Overridable Property VP5 As Double
    Public Overridable Property VP6Dovuta As Double
    Public Overridable Property VP6Credito As Double
    Public Overridable Property VP7 As Double
    Public Overridable Property VP8 As Double
    Public Overridable Property VP9 As Double
    Public Overridable Property VP10 As Double
    Public Overridable Property VP11 As Double
    Public Overridable Property VP12 As Double
    Public Overridable Property VP13 As Double
    Public Overridable Property VP14Credito As Double
    Public Overridable Property VP14Versare As Double
End Class
