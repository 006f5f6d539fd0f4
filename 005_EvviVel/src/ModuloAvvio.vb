' Startup for the updater. It first reads folder paths from the current user's registry into the
' shared module fields. It then keeps asking a new ClsNextVersion for the pending item until that
' reports -1 or ChiudiTutto is set. Informational items are shown and validated. Real updates end
' PrgWrapper processes, apply every file through Aggiorna, and then either validate or show the
' error form, which decides how the loop continues. While an item is processed the registry value
' Stato is "2", and it becomes "1" after the loop.
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32


Module ModuloAvvio
    Sub Main()

        Application.EnableVisualStyles()

        'Leggo i percorsi
        LeggiPath()

        ' The three dialogs are created once and reused on every pass; a form shown with
        ' ShowDialog is only hidden when it closes, so it can be shown again.
        Dim FrmAgg As New EvviVel.frmAggiornamenti
        Dim FrmMsg As New EvviVel.frmMessaggi
        Dim FrmErr As New EvviVel.frmErrori

        Try

            ' frmErrori's retry button sets this flag, which ends the loop before the next item.
            EvviVel.ChiudiTutto = False

            ' ValvoLin ha già creato la cartella...
            Dim NewVersion As New EvviVel.ClsNextVersion

            ' The condition is checked before each pass against the object created at the end of
            ' the previous one. Or evaluates both sides.
            Do Until NewVersion.GetVersionNumber = -1 Or EvviVel.ChiudiTutto

                If NewVersion.IsMessage = True Then
                    ' Pubblico messaggio informativo
                    FrmMsg.Messaggio = NewVersion.GetDescription
                    FrmMsg.ShowDialog()

                    NewVersion.ValidaAggiornamento(ClsNextVersion.EnumEsito.Ok, True)

                    ' Torno in Listen
                    Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ValvoLin\AutoUpdate").SetValue("Stato", "2")

                Else

                    ' Torno in Listen
                    Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ValvoLin\AutoUpdate").SetValue("Stato", "2")

                    ' On detection the loop ends with this item still pending, and Stato is then
                    ' set to "1" after the loop.
                    If TecnoPhoneCallsInEsecuzione() Then
                        MsgBox("E' stato rilevato il programma delle telefonate di ValvoLin. Impossibile effettuare aggiornamenti. Chiudere il programma 'TecnoPhoneCalls' e rilanciare ValvoLin.", MsgBoxStyle.Exclamation, "Aggiornamenti automatici")
                        Exit Do
                    End If

                    ' Provo a chiudere PrgWrapper
                    Try
                        Dim processesArr() As Process
                        processesArr = Process.GetProcessesByName("PrgWrapper")
                        Dim Processo As Process
                        For Each Processo In processesArr
                            Processo.Kill()
                        Next
                    Catch ex As Exception

                    End Try

                    ' Aggiorno...
                    FrmAgg.Descrizione = "AGGIORNAMENTO NUMERO " & NewVersion.GetVersionNumber & vbCrLf & vbCrLf & NewVersion.GetDescription
                    FrmAgg.ShowDialog()

                    ' Aggiorna clears Errori before it fills it, so the count below reflects only
                    ' this update.
                    Aggiorna(NewVersion)

                    If EvviVel.Errori.Count = 0 Then
                        NewVersion.ValidaAggiornamento(ClsNextVersion.EnumEsito.Ok, True)
                        MsgBox("Aggiornamento completato correttamente!!!", MsgBoxStyle.Information, "ValvoLin Update")
                    Else
                        ' If Valida is true, the update is marked with an error outcome; retry
                        ' instead sets ChiudiTutto, so the item stays pending and the loop stops.
                        FrmErr.Versione = NewVersion.GetVersionNumber
                        FrmErr.ShowDialog()
                        If FrmErr.Valida Then
                            NewVersion.ValidaAggiornamento(ClsNextVersion.EnumEsito.Errore, True)
                        End If
                    End If

                End If

                ' Aggiorno la nuova cliente successiva...
                NewVersion = Nothing
                ' The fresh instance is what the loop condition queries for the next item.
                NewVersion = New EvviVel.ClsNextVersion

            Loop

            ' Torno in Listen
            Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ValvoLin\AutoUpdate").SetValue("Stato", "1")

        Catch ex As Exception
            ' Any exception from the loop is shown in full; execution then reaches End either way.
            MsgBox(ex.ToString)
        End Try

        End

    End Sub

    ' Carica le cartelle per leggere e scrivere i file
    Private Sub LeggiPath()
        ' Each value goes through Mb, so the stored paths end with a backslash, and the GetValue
        ' default applies when a value is absent.
        PathDownload = Funzioni.Mb(Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ValvoLin\Percorsi").GetValue("CartellaAggiornamenti", ""))
        PathValvoLin = Funzioni.Mb(Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ValvoLin\Percorsi").GetValue("TargetDir", Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\ValvoLin\"))
        PathEvviVel = Funzioni.Mb(Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ValvoLin\Percorsi").GetValue("TargetDirEvviVel", Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\EvviVel\"))
        ' Not passed through Mb; the backslash is appended directly.
        PathSystem = Environment.SystemDirectory & "\"
        PathReport = Funzioni.Mb(Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ValvoLin\Percorsi").GetValue("PathRPT", ""))
        ' Built from the same value as PathDownload; "C:\Agg" becomes "C:\Agg\" and then
        ' "C:\Agg\Log\InfoDownload.xml".
        InfoDownload = Funzioni.Mb(Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ValvoLin\Percorsi").GetValue("CartellaAggiornamenti", "")) & "Log\InfoDownload.xml"
        ' Unlike PathValvoLin, no Program Files default.
        InfoSetup = Funzioni.Mb(Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ValvoLin\Percorsi").GetValue("TargetDir", "")) & "InfoSetup.xml"
        ' An empty value fails Directory.Exists and opens the configuration form. PathEvviVel is
        ' not checked.
        If Not Directory.Exists(PathDownload) Or Not Directory.Exists(PathValvoLin) Or Not Directory.Exists(PathReport) Then
            Dim FrmConfig As New EvviVel.frmConfigurazione
            FrmConfig.ShowDialog()
        End If
    End Sub

    ' Esegue gli aggiornamenti automatici
    Function Aggiorna(ByVal NewVersion As EvviVel.ClsNextVersion)
        ' The progress bar advances one step per file, from 0 to the number of files.
        Dim x As EvviVel.ClsFile
        Dim FileList As ArrayList

        Dim FrmBarra As New EvviVel.frmBarraProg

        Try
            Errori.Clear()
            FileList = NewVersion.GetNewFiles

            FrmBarra.Pb.Minimum = 0
            ' For example, with 3 files the bar runs from 0 to 3, reaching Maximum after the last
            ' Update.
            FrmBarra.Pb.Maximum = FileList.Count
            FrmBarra.Pb.Value = 0
            FrmBarra.Show()
            FrmBarra.Refresh()

            ' An exception stops the remaining files and goes into the list of errors.
            For Each x In FileList
                x.Update(NewVersion)
                FrmBarra.Pb.Value += 1
            Next

        Catch ex As Exception
            Errori.Add(ex.Message)
        End Try

        ' Runs after the Try, so the bar closes whether or not a file failed.
        FrmBarra.Close()
        FrmBarra = Nothing
        FileList = Nothing
        x = Nothing

    End Function

    ''' <summary>
    ''' Returns true if at least one TecnoPhoneCalls process exists, and also when the lookup
    ''' throws, so a failed check blocks the update.
    ''' </summary>
    Private Function TecnoPhoneCallsInEsecuzione() As Boolean

        Try

            Dim processesArr() As Process
            processesArr = Process.GetProcessesByName("TecnoPhoneCalls")
            If processesArr.Length >= 1 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return True
        End Try

    End Function

End Module
