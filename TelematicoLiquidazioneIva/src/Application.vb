' Reads command-line arguments of the form [KEY:value] into shared Common settings, sets WPF
' formatting to the machine culture, then opens the main window modally and waits for it to close.
Imports System.Windows

Class Application

    Private Sub app_Startup(sender As Object, e As StartupEventArgs)

        If e.Args.Count = 0 Then

            MsgBox("Impossibile avviare, parametri errati!", MsgBoxStyle.Critical, "Errore")
            ' Shutdown only asks the application to close, so Exit Sub is what stops the rest of
            ' startup from running.
            Application.Current.Shutdown()
            Exit Sub

        End If

        For Each singleArg As String In e.Args
            ' Values are cut out by fixed offsets, which assume the tag begins the argument and
            ' ']' ends it. For example, [TRIMESTRE:3] has length 13, so Substring(11, 1) gives
            ' "3".
            If singleArg.IndexOf("[AZIENDA:") <> -1 Then
                Common.NomeAzienda = singleArg.Substring(9, singleArg.Length - 10)
            ElseIf singleArg.IndexOf("[ANNO:") <> -1 Then
                Common.Anno = CInt(singleArg.Substring(6, singleArg.Length - 7))
            ElseIf singleArg.IndexOf("[TRIMESTRE:") <> -1 Then
                Common.Trimestre = CInt(singleArg.Substring(11, singleArg.Length - 12))
            ElseIf singleArg.IndexOf("[FILEINPUT:") <> -1 Then
                Common.FileInput = singleArg.Substring(11, singleArg.Length - 12)
            ElseIf singleArg.IndexOf("[FILEOUTPUT:") <> -1 Then
                Common.FileOutput = singleArg.Substring(12, singleArg.Length - 13)
            End If
        Next

        ' WPF elements take the machine's culture for amounts typed and shown (it-IT: 1.234,56).
        FrameworkElement.LanguageProperty.OverrideMetadata(GetType(FrameworkElement), New FrameworkPropertyMetadata(Markup.XmlLanguage.GetLanguage(Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)))

        Dim TelematicoLiquidazioneIvaWin As TelematicoLiquidazioneIva_Win = New TelematicoLiquidazioneIva_Win()
        TelematicoLiquidazioneIvaWin.ShowDialog()

    End Sub

End Class
