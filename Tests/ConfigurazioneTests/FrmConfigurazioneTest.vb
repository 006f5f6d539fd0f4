Imports Configurazione

''' <summary>The jobs of Configurazione. Ok and Annulla end in End, so those run the program itself.</summary>
Public Class FrmConfigurazioneTest

    ''' <summary>
    ''' This is the same key the service's Modulo.Impostazione reads. The tests set it up and read
    ''' back what Configurazione wrote there.
    ''' </summary>
    Private Const Chiave As String = "Software\PriroRen\VelvirexServerUpdate"
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "ConfigurazioneTest")

    ''' <summary>
    ''' xUnit makes a new instance for each test, so this runs before every test. The key and the
    ''' folder are removed (False: no error when the key is absent), and every test starts from
    ''' nothing.
    ''' </summary>
    Public Sub New()
        Registry.LocalMachine.DeleteSubKeyTree(Chiave, False)
        If Directory.Exists(Cartella) Then Directory.Delete(Cartella, True)
    End Sub

    Private Sub Salva(ByVal dir As String, ByVal intervalloMs As Integer)
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(Chiave)
            k.SetValue("UrlDownload", "http://127.0.0.1:1/upload/")
            k.SetValue("UrlSrvUpdate", "http://127.0.0.1:1/RedirectService.asmx")
            k.SetValue("DownloadIntervalMs", intervalloMs)
            k.SetValue("DirAggiornamenti", dir)
            k.SetValue("PasswordSA", "pw")
            k.SetValue("TargetDirVelvirexServerUpdate", "/opt/app")
            ' Saved now: Mono would otherwise save them 3 s later, over what the program writes.
            k.Flush()
        End Using
    End Sub

    Private Function Valore(ByVal nome As String) As Object
        Return Registro(Registry.LocalMachine, Chiave, nome)
    End Function

    ''' <summary>Raises the form's Load as Show does, with no window that could take the next test's keys.</summary>
    Private Sub Carica(ByVal f As Windows.Forms.Form)
        ' OnLoad is protected, so it is called through reflection.
        f.GetType().GetMethod("OnLoad", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
    End Sub

    Private Function Campo(ByVal f As Windows.Forms.Form, ByVal nome As String) As String
        Return f.Controls(nome).Text
    End Function

    <Fact>
    Public Sub ApreConIValoriSalvatiOIPredefiniti()
        Using f As New frmConfigurazione
            Carica(f)
            ' With the key just deleted, the form falls back to its defaults.
            Assert.Equal("http://updates.example/upload/auto65/", Campo(f, "TxtUrlDownload"))
            Assert.Equal("10", Campo(f, "TxtInterval"))
        End Using
        Salva(Cartella, 900000)
        Using f As New frmConfigurazione
            Carica(f)
            Assert.Equal("http://127.0.0.1:1/upload/", Campo(f, "TxtUrlDownload"))
            Assert.Equal("http://127.0.0.1:1/RedirectService.asmx", Campo(f, "TxtUrlServer"))
            ' The interval is saved in milliseconds and shown in minutes: 900000 / 60000 gives
            ' "15".
            Assert.Equal("15", Campo(f, "TxtInterval"))
            ' The folder is shown as saved, with no trailing backslash added on load.
            Assert.Equal(Cartella, Campo(f, "TxtPathDownload"))
            Assert.Equal("pw", Campo(f, "TxtPWDSA"))
            Assert.Equal("/opt/app", Campo(f, "TxtAppPath"))
        End Using
    End Sub

    ''' <summary>Runs Configurazione, presses Ok and answers its message with Return; True when it has then ended.</summary>
    Private Function Ok(ByVal attesaMs As Integer) As Boolean
        ' Ok is reached three Tabs from the focused control. The message that follows bears the
        ' form's title, so its window is found by leaving out the form's id.
        Dim p As Process = Avvia("Configurazione.exe")
        Try
            Dim id As String = Finestra("Configurazione")
            Premi(id, "Tab Tab Tab Return")
            Premi(Finestra("Configurazione", 10, id), "Return")
            ' This is False when the program is still running after attesaMs; Finally ends it
            ' either way.
            Return p.WaitForExit(attesaMs)
        Finally
            Termina(p)
        End Try
    End Function

    <Fact>
    Public Sub OkCreaLaCartellaESalvaConIntervalloMinimo()
        Salva(Cartella, 120000)
        Assert.True(Ok(20000))
        Assert.True(Directory.Exists(Path.Combine(Cartella, "Log")))
        ' 120000 ms (2 minutes) is saved back as 300000 (5 minutes), the minimum the test's name
        ' speaks of. The folder gets its trailing backslash, and its Log subfolder exists.
        Assert.Equal(300000, CInt(Valore("DownloadIntervalMs")))
        Assert.Equal(Cartella & "\", Valore("DirAggiornamenti"))
    End Sub

    <Fact>
    Public Sub CartellaVuotaRifiutata()
        Salva("", 900000)
        ' With an empty folder the program is still open after 3 s, and neither setting is
        ' written.
        Assert.False(Ok(3000))
        Assert.Equal("", Valore("DirAggiornamenti"))
        Assert.Equal(900000, CInt(Valore("DownloadIntervalMs")))
    End Sub

    <Fact>
    Public Sub AnnullaAvvisaEdEsce()
        Salva(Cartella, 900000)
        Dim p As Process = Avvia("Configurazione.exe")
        Try
            Premi(Finestra("Configurazione"), "Tab Tab Tab Tab Return")
            ' This is the message box that Annulla shows; it is given 10 s to appear.
            Dim messaggio As String = Finestra("VelvirexAutoUpdate - Server", 10)
            Assert.NotEqual("", messaggio)
            ' The message waits for its answer.
            Threading.Thread.Sleep(2000)
            ' After 2 s the same window still shows and the process is alive: the program waits on
            ' the answer rather than ending by itself.
            Assert.Equal(messaggio, Finestra("VelvirexAutoUpdate - Server", 1))
            Assert.False(p.HasExited)
            Premi(messaggio, "Return")
            Assert.True(p.WaitForExit(20000))
        Finally
            Termina(p)
        End Try
        ' After Annulla the folder was never created and the settings are as saved.
        Assert.False(Directory.Exists(Cartella))
        Assert.Equal(Cartella, Valore("DirAggiornamenti"))
        Assert.Equal(900000, CInt(Valore("DownloadIntervalMs")))
    End Sub

End Class
