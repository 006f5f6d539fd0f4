Option Explicit On 
Imports Microsoft.Win32

Public Class frmConfigurazione
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When True, cancelling shows a message and ends the whole process instead of just closing the
    ''' form; when set False by the caller, cancel only closes this window.
    ''' </summary>
    Public CloseOnCancel As Boolean = True

    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click
        If CloseOnCancel Then
            MsgBox("Parametri di configurazione errati." & vbCrLf & "Riavviare il programma per eseguire nuovamente la configurazione.", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "VelvirexAutoUpdate - Server")
            End
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks each field in turn and stops at the first failure with a message, so nothing is
    ''' written to the registry unless every check passes.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        If Trim(TxtPathDownload.Text) = "" Then
            MsgBox("Directory errata!" & vbCrLf & "Impossibile salvare!", MsgBoxStyle.Information, "Configurazione")
            Exit Sub
        End If

        ' A missing download folder can be created on request, together with a Log subfolder
        ' inside it; refusing aborts the save.
        If Not System.IO.Directory.Exists(TxtPathDownload.Text) Then
            If MsgBox("La cartella " & TxtPathDownload.Text & " non esiste." & vbCrLf & "Si desidera crearla?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Configurazione") = MsgBoxResult.Yes Then
                IO.Directory.CreateDirectory(TxtPathDownload.Text)
                IO.Directory.CreateDirectory(Funzioni.Mb(TxtPathDownload.Text) & "Log")
            Else
                MsgBox("Directory errata!" & vbCrLf & "Impossibile salvare!", MsgBoxStyle.Information, "Configurazione")
                Exit Sub
            End If
        End If

        If TxtUrlDownload.Text = "" Then
            MsgBox("Manca il link alla pagina dei download!" & vbCrLf & "Impossibile salvare!", MsgBoxStyle.Information, "Configurazione")
            Exit Sub
        End If

        If TxtUrlServer.Text = "" Then
            MsgBox("Manca il link alla pagina di servizio per i downlaoad!" & vbCrLf & "Impossibile salvare!", MsgBoxStyle.Information, "Configurazione")
            Exit Sub
        End If

        ' Val returns 0 for empty or non-numeric text, so "abc" or "0" both fail here, while a
        ' value like "3" passes and is raised later by Salva.
        If Val(TxtInterval.Text) = 0 Then
            MsgBox("Non è stato specificato quanto tempo deve trascorrere tra un download e l'altro!" & vbCrLf & "Impossibile salvare!", MsgBoxStyle.Information, "Configurazione")
            Exit Sub
        End If

        ' End terminates the process right after saving, so the form never returns to a caller
        ' when OK succeeds.
        Salva()
        End
    End Sub

    Public Sub Salva()
        ' Enforces a minimum interval of 5 minutes, writing the clamped value back to the textbox
        ' before it is stored.
        If Val(TxtInterval.Text) < 5 Then TxtInterval.Text = 5

        Registry.LocalMachine.CreateSubKey("Software\PriroRen\VelvirexServerUpdate").SetValue("UrlDownload", TxtUrlDownload.Text)
        Registry.LocalMachine.CreateSubKey("Software\PriroRen\VelvirexServerUpdate").SetValue("UrlSrvUpdate", TxtUrlServer.Text)
        ' The textbox holds minutes but the registry stores milliseconds: 10 minutes becomes 10 *
        ' 60 * 1000 = 600000.
        Registry.LocalMachine.CreateSubKey("Software\PriroRen\VelvirexServerUpdate").SetValue("DownloadIntervalMs", Val(TxtInterval.Text) * 60 * 1000)
        ' Stored with a trailing backslash via Mb, so "C:\Dir" is saved as "C:\Dir\" and the Log
        ' subfolder path can be appended directly.
        Registry.LocalMachine.CreateSubKey("Software\PriroRen\VelvirexServerUpdate").SetValue("DirAggiornamenti", Funzioni.Mb(TxtPathDownload.Text))
        Registry.LocalMachine.CreateSubKey("Software\PriroRen\VelvirexServerUpdate").SetValue("PasswordSA", TxtPWDSA.Text)
        Registry.LocalMachine.CreateSubKey("Software\PriroRen\VelvirexServerUpdate").SetValue("TargetDirVelvirexServerUpdate", TxtAppPath.Text)
        ' Saved at once: End follows, and Mono would otherwise save them only later, or not at all if it exits with an error.
        Registry.LocalMachine.CreateSubKey("Software\PriroRen\VelvirexServerUpdate").Flush()

    End Sub

    Private Sub frmConfigurazione_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Key As RegistryKey

        ' Opened read-only; the result is Nothing when the key has never been created, for example
        ' before the first save.
        Key = Registry.LocalMachine.OpenSubKey("Software\PriroRen\VelvirexServerUpdate")
        If Not Key Is Nothing Then
            TxtUrlDownload.Text = Key.GetValue("UrlDownload", "http://updates.example/upload/auto65/")
            TxtUrlServer.Text = Key.GetValue("UrlSrvUpdate", "http://updates.example/RedirectService.asmx")
            ' Reverses the conversion in Salva: 600000 ms divided by 60000 gives 10 minutes.
            TxtInterval.Text = Val(Key.GetValue("DownloadIntervalMs", "600000")) / 60000
            TxtPathDownload.Text = Key.GetValue("DirAggiornamenti", "C:\RalbeMex\")
            TxtPWDSA.Text = Key.GetValue("PasswordSA", "")
            TxtAppPath.Text = Key.GetValue("TargetDirVelvirexServerUpdate", "")
            Key.Close()
        Else
            ' Without a saved key, only the two URLs and the interval get defaults; the folder,
            ' password and application path stay empty.
            TxtUrlDownload.Text = "http://updates.example/upload/auto65/"
            TxtUrlServer.Text = "http://updates.example/RedirectService.asmx"
            TxtInterval.Text = 10
        End If
    End Sub
End Class
