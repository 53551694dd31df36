''' <summary>
''' Comprende le propriet necessarie per riempire la maschera principale del Componenete
''' </summary>
''' <remarks></remarks>
Public Class VistaGriglia


    ''' <summary>
    ''' Plain backing fields with no change notification, so WPF bindings do not see values set
    ''' after they first read them.
    ''' </summary>
    Private _Anno As Integer

    ''' <summary>
    ''' Properties only store and return, with no range checks, so Trimestre or Anno accept any
    ''' integer, including zero or negative values.
    ''' </summary>
    Public Property Anno() As Integer
        Get
            Return _Anno
        End Get
        Set(ByVal value As Integer)
            _Anno = value
        End Set
    End Property

    Private _Trimestre As Integer

    Public Property Trimestre() As Integer
        Get
            Return _Trimestre
        End Get
        Set(ByVal value As Integer)
            _Trimestre = value
        End Set
    End Property

    Private _NumeroModuli As Integer

    Public Property NumeroModuli() As Integer
        Get
            Return _NumeroModuli
        End Get
        Set(ByVal value As Integer)
            _NumeroModuli = value
        End Set
    End Property

    ''' <summary>
    ''' TipoDichiarazione and TipoDichiarazioneString are stored independently, and setting one
    ''' never updates the other.
    ''' </summary>
    Private _TipoDichiarazione As Integer

    Public Property TipoDichiarazione() As Integer
        Get
            Return _TipoDichiarazione
        End Get
        Set(ByVal value As Integer)
            _TipoDichiarazione = value
        End Set
    End Property

    Private _TipoDichiarazioneString As String
    ''' <summary>
    ''' E' la descrizione del tipo dichiarazione che il motore utilizza
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TipoDichiarazioneString() As String
        Get
            Return _TipoDichiarazioneString
        End Get
        Set(ByVal value As String)
            _TipoDichiarazioneString = value
        End Set
    End Property



End Class
