''' <summary>
''' Jobs A1-A2 of SelfClientUpdate and C1 of SelfServerUpdate: each ends in End, so each runs the program itself.
''' </summary>
Public Class SelfUpdateTest

    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "SelfUpdateTest")
    Private ReadOnly DirEvviVel As String = Path.Combine(Cartella, "EvviVel")
    Private ReadOnly Storia As String = Path.Combine(Cartella, "InfoSetup.xml")

    Public Sub New()
        If Directory.Exists(Cartella) Then Directory.Delete(Cartella, True)
        Directory.CreateDirectory(DirEvviVel)
    End Sub

    ''' <summary>The EvviVel folder as E10 leaves it (Temp.xml of version 8) and a history up to version 7.</summary>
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
    Public Sub A1_AttendeEvviVelLoSostituisceERegistraLaVersione()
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
    Public Sub A2_SenzaCopiaNuovaRipetiLasciaLaStoriaIgnoraRegistraErrore()
        PreparaClient()
        ' The focus starts in the error text: Tab reaches Ignora, Tab Tab the retry button.
        Fallisce("Tab Tab Return", False)
        Assert.Equal("7:1", Versioni())
        Fallisce("Tab Return", True)
        Assert.Equal("8:2 7:1", Versioni())
    End Sub

End Class
