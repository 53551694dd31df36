Imports System.ComponentModel
Imports System.Drawing.Printing

''' <summary>
''' Printer
''' </summary>
''' <remarks></remarks>
Public Class PrinterHelper

    ''' <summary>
    ''' Ottiene l'elenco delle stampanti disponibili
    ''' </summary>
    ''' <returns>BindingList</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAvailablePrinters() As BindingList(Of String)
        ' Snapshot of the installed printer names at call time. It is empty when none are
        ' installed, and printers added later are not reflected.
        Dim buf As New BindingList(Of String)

        For Each name As String In PrinterSettings.InstalledPrinters
            buf.Add(name)
        Next

        Return buf
    End Function

End Class
