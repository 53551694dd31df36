''' <summary>
''' Valori ricevuti dal programma chiamante all'avvio: [AZIENDA:], [ANNO:], [TRIMESTRE:],
''' [FILEINPUT:] e [FILEOUTPUT:].
''' </summary>
Public Module Common

    Public Property NomeAzienda As String
    Public Property Anno As Integer
    Public Property Trimestre As Integer
    Public Property FileInput As String
    Public Property FileOutput As String

End Module
