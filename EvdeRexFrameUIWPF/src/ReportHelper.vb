Imports System.IO

''' <summary>
''' Implementazione report
''' </summary>
''' <remarks></remarks>
Public Class ReportHelper

    ''' <summary>
    ''' Caricamento immagine
    ''' </summary>
    ''' <param name="FilePath">Path del file</param>
    ''' <returns>Immagine</returns>
    ''' <remarks></remarks>
    Public Shared Function LoadImage(ByVal FilePath As String) As Byte()
        Try
            Dim fs As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
            ' The array is sized from the file length, so an empty file gives a zero-length array
            ' rather than Nothing.
            Dim buffer(fs.Length - 1) As Byte
            fs.Read(buffer, 0, Convert.ToInt32(fs.Length))
            fs.Close()
            Return buffer

        Catch ex As Exception
        End Try
        ' Reached when opening or reading the file fails, so callers must handle Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Caricamento immagine
    ''' </summary>
    ''' <param name="objDataRow">Datarow</param>
    ''' <param name="strImageField">Nome colonna</param>
    ''' <param name="FilePath">Path del file</param>
    ''' <remarks></remarks>
    Private Sub LoadImage(ByVal objDataRow As DataRow, ByVal strImageField As String, ByVal FilePath As String)
        Try
            Dim fs As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
            Dim buffer(fs.Length - 1) As Byte
            fs.Read(buffer, 0, Convert.ToInt32(fs.Length))
            fs.Close()

            ' On any failure the column keeps its previous value.
            objDataRow(strImageField) = buffer

        Catch ex As Exception
        End Try
    End Sub

End Class
