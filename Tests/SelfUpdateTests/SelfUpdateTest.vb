''' <summary>
''' The jobs of SelfClientUpdate and SelfServerUpdate: each ends in End, so each runs the program itself.
''' </summary>
Public Class SelfUpdateTest

    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "SelfUpdateTest")
    Private ReadOnly DirEvviVel As String = Path.Combine(Cartella, "EvviVel")
    Private ReadOnly Storia As String = Path.Combine(Cartella, "InfoSetup.xml")

    Public Sub New()
        If Directory.Exists(Cartella) Then Directory.Delete(Cartella, True)
        Directory.CreateDirectory(DirEvviVel)
    End Sub

    ''' <summary>The EvviVel folder as EvviVel's self-update leaves it (Temp.xml of version 8) and a history up to version 7.</summary>
    Private Sub PreparaClient()
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\EvviVel")
            k.SetValue("TargetDirEvviVel", DirEvviVel)
        End Using
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ValvoLin\Percorsi")
            k.SetValue("TargetDir", Cartella)
        End Using
        File.WriteAllText(Path.Combine(DirEvviVel, "Temp.xml"), "<Versioni><Versione Numero=""8""><Data>1/2/2025</Data><Descrizione>EvviVel</Descrizione><Esito>1</Esito></Versione></Versioni>")
        File.WriteAllText(Storia, "<Versioni><Versione Numero=""7""><Data /><Descrizione /><Esito>1</Esito></Versione></Versioni>")
    End Sub

    ''' <summary>Numero and Esito of each Versione of the history, newest first.</summary>
    Private Function Versioni() As String
        Dim xd As New XmlDocument
        xd.Load(Storia)
        Dim s As String = ""
        For Each v As XmlNode In xd.SelectNodes("//Versione")
            s &= v.Attributes("Numero").Value & ":" & v.SelectSingleNode("Esito").InnerText & " "
        Next
        Return s.Trim()
    End Function

    <Fact>
    Public Sub AttendeEvviVelLoSostituisceERegistraLaVersione()
        PreparaClient()
        Dim vecchio As String = Path.Combine(DirEvviVel, "EvviVel.exe")
        File.Copy("/bin/sleep", vecchio)
        File.WriteAllText(Path.Combine(DirEvviVel, "EvviVelA.exe"), "nuovo")
        ' A running process whose main module is EvviVel.exe: the updater waits for it.
        Dim evvivel As Process = Process.Start(New ProcessStartInfo(vecchio, "30") With {.UseShellExecute = False})
        Dim p As Process = Avvia("SelfClientUpdate.exe")
        Try
            Assert.NotEqual("", Finestra("Aggiornamento in corso...."))
            Threading.Thread.Sleep(1000)
            Assert.True(File.Exists(Path.Combine(DirEvviVel, "EvviVelA.exe")))
            evvivel.Kill()
            Premi(Finestra("ValvoLin Update"), "Return")
            Assert.True(p.WaitForExit(20000))
        Finally
            Termina(evvivel)
            Termina(p)
        End Try
        Assert.Equal("nuovo", File.ReadAllText(vecchio))
        Assert.False(File.Exists(Path.Combine(DirEvviVel, "EvviVelA.exe")))
        Assert.Equal("8:1 7:1", Versioni())
        ' With no EvviVel key, a copy of the updater works in its own folder.
        Registry.CurrentUser.DeleteSubKeyTree("Software\VB and VBA Program Settings\EvviVel")
        For Each f As String In Directory.GetFiles(Bin, "System.*.dll").Concat({Path.Combine(Bin, "SelfClientUpdate.exe")})
            File.Copy(f, Path.Combine(DirEvviVel, Path.GetFileName(f)))
        Next
        File.WriteAllText(Path.Combine(DirEvviVel, "EvviVelA.exe"), "ancora")
        File.WriteAllText(Path.Combine(DirEvviVel, "Temp.xml"), "<Versioni><Versione Numero=""9""><Data /><Descrizione /><Esito>1</Esito></Versione></Versioni>")
        p = Avvia(Path.Combine(DirEvviVel, "SelfClientUpdate.exe"))
        Try
            Premi(Finestra("ValvoLin Update"), "Return")
            Assert.True(p.WaitForExit(20000))
        Finally
            Termina(p)
        End Try
        Assert.Equal("ancora", File.ReadAllText(vecchio))
        Assert.Equal("9:1 8:1 7:1", Versioni())
    End Sub

    ''' <summary>Runs SelfClientUpdate with no EvviVelA.exe and answers its error dialog, which names version 8.</summary>
    Private Sub Fallisce(ByVal tasti As String, ByVal conferma As Boolean)
        Dim p As Process = Avvia("SelfClientUpdate.exe")
        Try
            Dim id As String = Finestra("ValvoLin Update - Errori")
            Assert.NotEqual("", Finestra(".*aggiornamento n.*8 e quindi.*", 10))
            Premi(id, tasti)
            If conferma Then Premi(Finestra("ValvoLin Update", 10), "Return")
            Assert.True(p.WaitForExit(20000))
        Finally
            Termina(p)
        End Try
    End Sub

    <Fact>
    Public Sub SenzaCopiaNuovaRipetiLasciaLaStoriaIgnoraRegistraErrore()
        PreparaClient()
        File.WriteAllText(Path.Combine(DirEvviVel, "EvviVel.exe"), "vecchio")
        ' The focus starts in the error text: Tab reaches Ignora, Tab Tab the retry button.
        Fallisce("Tab Tab Return", False)
        Assert.Equal("7:1", Versioni())
        Fallisce("Tab Return", True)
        Assert.Equal("8:2 7:1", Versioni())
        Assert.Equal("vecchio", File.ReadAllText(Path.Combine(DirEvviVel, "EvviVel.exe")))
    End Sub

    ''' <summary>Runs a program of bin/ to its end.</summary>
    Private Sub Esegui(ByVal exe As String, Optional ByVal argomenti As String = "")
        Dim p As Process = Avvia(exe, argomenti)
        Try
            Assert.True(p.WaitForExit(60000))
        Finally
            Termina(p)
        End Try
    End Sub

    <Fact>
    Public Sub FermaIlServizioSostituisceLExeELoRiavvia()
        Dim dir As String = Path.Combine(Cartella, "Servizio")
        Dim exe As String = Path.Combine(dir, "VelvirexServerUpdate.exe")
        Directory.CreateDirectory(dir)
        File.Copy(Path.Combine(Bin, "BITS.dll"), Path.Combine(dir, "BITS.dll"))
        File.Copy(Path.Combine(Bin, "VelvirexServerUpdate.exe"), exe)
        ' The new copy: the same service with one byte more.
        Dim nuovo As Byte() = File.ReadAllBytes(exe)
        ReDim Preserve nuovo(nuovo.Length)
        File.WriteAllBytes(Path.Combine(dir, "VelvirexServerUpdateA.exe"), nuovo)
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\PriroRen\VelvirexServerUpdate")
            k.SetValue("TargetDirVelvirexServerUpdate", dir)
            k.SetValue("DownloadIntervalMs", 600000)
        End Using
        ' What the programs started from here inherit: NET on PATH, the service folder, an event log of files.
        Environment.SetEnvironmentVariable("PATH", Bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("NET_SERVICES_DIR", dir)
        Environment.SetEnvironmentVariable("BITS_JOBS_DIR", Path.Combine(Cartella, "BITS"))
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(Cartella, "eventlog"))
        Dim blocco As String = Path.Combine(dir, "VelvirexServerUpdate.lock")
        Try
            Esegui("NET.exe", "START VelvirexServerUpdate")
            Dim vecchio As Integer = File.ReadAllText(blocco)
            Esegui("SelfServerUpdate.exe")
            Assert.Equal(nuovo, File.ReadAllBytes(exe))
            Assert.False(File.Exists(Path.Combine(dir, "VelvirexServerUpdateA.exe")))
            Dim servizio As Integer = File.ReadAllText(blocco)
            Assert.NotEqual(vecchio, servizio)
            Assert.False(Process.GetProcessById(servizio).HasExited)
            ' No A copy: the error goes to the event log; the exe stays and the service runs again.
            Esegui("SelfServerUpdate.exe")
            Assert.Contains(Directory.GetFiles(Path.Combine(Cartella, "eventlog"), "*.log", SearchOption.AllDirectories), Function(f) File.ReadAllText(f).Contains("VelvirexServerUpdateA.exe"))
            Assert.Equal(nuovo, File.ReadAllBytes(exe))
            Assert.False(Process.GetProcessById(File.ReadAllText(blocco)).HasExited)
        Finally
            Esegui("NET.exe", "STOP VelvirexServerUpdate")
        End Try
    End Sub

End Class
