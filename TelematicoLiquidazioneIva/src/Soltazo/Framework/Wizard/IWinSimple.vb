Imports System.Windows

Namespace Soltazo.Framework.Wizard

    ''' <summary>
    ''' Finestra che si inizializza con Init e si chiude con Close.
    ''' </summary>
    Public Interface IWinSimple
        Property Owner As Window
        Sub Close()
        Function Init(ByVal PrmFlagShowError As Boolean,
                      ByVal PrmFlagShowInfo As Boolean,
                      ByVal PrmFunctionId As String,
                      ByVal PrmDescrizioneProgramma As String) As eResult
    End Interface

End Namespace
