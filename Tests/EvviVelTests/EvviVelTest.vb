''' <summary>
''' EvviVel's jobs, run as its own process (they end in End or wait for a person), on a
''' download folder and settings made here; then the rules under them, through ClsNextVersion and ClsFile.
''' regsvr32 is the stand-in on PATH; a setup program, a COM .exe, regasm.exe and SelfClientUpdate.exe are
''' copies of it, so each run leaves its name and arguments in REGSVR32_LOG.
''' </summary>
Public Class EvviVelTest

    ''' <summary>
    ''' VB's SaveSetting and GetSetting keep their values under this key; the sections
    ''' ValvoLin\Percorsi, ValvoLin\AutoUpdate and EvviVel are written below it.
    ''' </summary>
    Private Const Chiave As String = "Software\VB and VBA Program Settings\"
    ''' <summary>
    ''' Finestra matches these titles as anchored xdotool patterns, so the dots here match any
    ''' character.
    ''' </summary>
    Private Const Agg As String = "Nuovi aggiornamenti pronti per l'installazione..."
    Private Const Conf As String = "Configurazione aggiornamenti automatici - client"
    ''' <summary>
    ''' Everything a test makes lies under T: downloads in Dl, the program folder in Vl, reports in
    ''' Rpt, EvviVel's folder in Ev, and the run log in Log.
    ''' </summary>
    Private ReadOnly T As String = Path.Combine(Path.GetTempPath(), "EvviVelTest")
    Private ReadOnly Dl As String = Path.Combine(T, "dl")
    Private ReadOnly Vl As String = Path.Combine(T, "vl")
    Private ReadOnly Rpt As String = Path.Combine(T, "rpt")
    Private ReadOnly Ev As String = Path.Combine(T, "ev")
    Private ReadOnly Log As String = Path.Combine(T, "reg.log")

    Public Sub New()
        ' Each test gets a fresh instance, so this wipes whatever the previous test left.
        If Directory.Exists(T) Then Directory.Delete(T, True)
        For Each d As String In {Path.Combine(Dl, "Log"), Vl, Rpt, Ev}
            Directory.CreateDirectory(d)
        Next
        Environment.SetEnvironmentVariable("REGSVR32_LOG", Log)
        BinNelPath()
        Salva(Vl)
    End Sub

    ''' <summary>The client settings, saved at once (Mono would save them later, over what the program writes).</summary>
    Private Sub Salva(ByVal valvoLin As String, Optional ByVal report As String = Nothing)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Chiave & "ValvoLin\Percorsi")
            k.SetValue("TargetDir", valvoLin)
            k.SetValue("CartellaAggiornamenti", Dl & "\")
            ' When report is Nothing the Rpt folder is used; an empty string is stored as it is.
            k.SetValue("PathRPT", If(report, Rpt & "\"))
            k.SetValue("TargetDirEvviVel", Ev & "\")
            k.Flush()
        End Using
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Chiave & "EvviVel")
            k.SetValue("TargetDirEvviVel", Ev)
            k.Flush()
        End Using
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Chiave & "ValvoLin\AutoUpdate")
            ' A finished run is expected to leave "1" here, and "2" is looked for while a run is
            ' between groups.
            k.SetValue("Stato", "0")
            k.Flush()
        End Using
    End Sub

    Private Function Valore(ByVal sottochiave As String, ByVal nome As String) As Object
        Return Registro(Registry.CurrentUser, Chiave & "ValvoLin\" & sottochiave, nome)
    End Function

    ''' <summary>Log\InfoDownload.xml as 002's clsLog writes it, the groups given newest first.</summary>
    Private Sub Gruppi(ByVal ParamArray gruppi() As String)
        File.WriteAllText(Path.Combine(Dl, "Log", "InfoDownload.xml"), "<Gruppi>" & String.Join("", gruppi) & "</Gruppi>")
    End Sub

    Private Function Gruppo(ByVal n As Integer, ByVal contenuto As String, Optional ByVal stato As Integer = 1, Optional ByVal messaggio As Integer = 0) As String
        ' Stato 1 marks a group whose files all arrived, as clsLog.ValidateJob sets it.
        Return "<Gruppo Numero=""" & n & """ Stato=""" & stato & """ Messaggio=""" & messaggio & """><Data>ieri</Data><DataFine>oggi</DataFine><Descrizione>Gruppo " & n & "</Descrizione><TargetDownload>" & Dl & "\" & n & "\</TargetDownload>" & contenuto & "</Gruppo>"
    End Function

    ''' <summary>A container of the group (ClientFiles, ServerFiles Installed="0", ...) with its files.</summary>
    Private Function Cf(ByVal contenitore As String, ByVal ParamArray files() As String) As String
        ' Only the first word closes the tag, so a container can carry attributes: "ServerFiles
        ' Installed=""0""" opens with them and closes as </ServerFiles>.
        Return "<" & contenitore & ">" & String.Join("", files) & "</" & contenitore.Split(" "c)(0) & ">"
    End Function

    Private Function Fl(ByVal nome As String, Optional ByVal relativo As String = "ValvoLin", Optional ByVal destinazione As String = "", Optional ByVal registrare As Boolean = False) As String
        ' Registare is spelled as clsLog writes it, and the Boolean is written as True or False.
        Return "<File JobID=""" & Guid.NewGuid.ToString & """ Stato=""1"" RelativePath=""" & relativo & """ DestinationPath=""" & destinazione & """ Registare=""" & registrare & """>" & nome & "</File>"
    End Function

    ''' <summary>The group's downloaded files, each holding its own name.</summary>
    Private Function Scarica(ByVal n As Integer, ByVal ParamArray nomi() As String) As String
        ' This is the folder Dl\n that Gruppo names in TargetDownload. Each file holds its own
        ' name, so a copy's contents show where it came from.
        Dim d As String = Directory.CreateDirectory(Path.Combine(Dl, n.ToString)).FullName
        For Each nome As String In nomi
            File.WriteAllText(Path.Combine(d, nome), nome)
        Next
        Return d
    End Function

    ''' <summary>Numero and Esito of InfoSetup.xml's entries, newest first: "8:1 7:1".</summary>
    Private Function Storia(Optional ByVal nome As String = Nothing) As String
        Dim x As New XmlDocument
        x.Load(If(nome, Path.Combine(Vl, "InfoSetup.xml")))
        Dim s As New List(Of String)
        For Each v As XmlNode In x.SelectNodes("/Versioni/Versione")
            s.Add(v.Attributes("Numero").Value & ":" & v.SelectSingleNode("Esito").InnerText)
        Next
        Return String.Join(" ", s)
    End Function

    ''' <summary>
    ''' Presses the keys on the window until a window goes or comes: under Xvfb a form shown again after a
    ''' dialog misses the first keys it is sent.
    ''' </summary>
    Private Sub Rispondi(ByVal titolo As String, ByVal tasti As String)
        Dim id As String = Finestra(titolo)
        ' This is a snapshot of the visible top-level windows; any change after a press counts as
        ' answered.
        Dim prima As String = Xdotool("search --onlyvisible --maxdepth 1 --name .")
        ' There are four tries, each watched for 7 × 300 ms = 2.1 s. If nothing changes, the loop
        ' just ends and the test's next wait fails.
        For i As Integer = 1 To 4
            Premi(id, tasti)
            For j As Integer = 1 To 7
                Threading.Thread.Sleep(300)
                If Xdotool("search --onlyvisible --maxdepth 1 --name .") <> prima Then Exit Sub
            Next
        Next
    End Sub

    ''' <summary>A process of the given name that runs for a minute (a copy of sleep).</summary>
    Private Function Processo(ByVal nome As String) As Process
        ' A copy of sleep is started, so the process runs under the given name, for 60 seconds.
        File.Copy("/bin/sleep", Path.Combine(T, nome))
        Return Process.Start(New ProcessStartInfo(Path.Combine(T, nome), "60") With {.UseShellExecute = False})
    End Function

    ''' <summary>Runs EvviVel.exe, answering its windows in turn (title, keys), and waits for its end.</summary>
    Private Sub Esegui(ByVal ParamArray passi() As String)
        Dim p As Process = Avvia("EvviVel.exe")
        Try
            ' passi holds pairs of title and keys. With none, the run is only waited for.
            For i As Integer = 0 To passi.Length - 1 Step 2
                Rispondi(passi(i), passi(i + 1))
            Next
            Assert.True(p.WaitForExit(20000))
        Finally
            Termina(p)
        End Try
    End Sub

    ''' <summary>Runs EvviVel.exe up to a window that must show after the keys; the run is then ended.</summary>
    Private Sub Mostra(ByVal tasti As String, ByVal attesa As String)
        Dim p As Process = Avvia("EvviVel.exe")
        Try
            Rispondi(Conf, tasti)
            Assert.NotEqual("", Finestra(attesa, 10))
        Finally
            If Not p.HasExited Then p.Kill() : p.WaitForExit()
            Termina(p)
        End Try
    End Sub

    <Fact>
    Public Sub SalvaControllaLeCartelle()
        ' TargetDir does not exist, so saving is expected to bring a window titled ValvoLin
        ' Update.
        Salva(Path.Combine(T, "manca"))
        Mostra("Tab Tab Tab Tab Return", "ValvoLin Update")
        ' A NonUsare folder among the downloads, with a missing report folder, brings a window
        ' titled EvviVel instead.
        Directory.CreateDirectory(Path.Combine(Dl, "NonUsare"))
        Salva(Vl, Path.Combine(T, "manca"))
        Mostra("Tab Tab Tab Tab Return", "EvviVel")
        Directory.Delete(Path.Combine(Dl, "NonUsare"))
        Salva(Vl, Path.Combine(T, "manca"))
        ' Once NonUsare is gone the save goes through. TargetDir gets its backslash, the missing
        ' report folder is stored as given with a backslash, and Stato becomes 1.
        Esegui(Conf, "Tab Tab Tab Tab Return")
        Assert.Equal(Vl & "\", Valore("Percorsi", "TargetDir"))
        Assert.Equal(Path.Combine(T, "manca") & "\", Valore("Percorsi", "PathRPT"))
        Assert.Equal("1", Valore("AutoUpdate", "Stato"))
    End Sub

    <Fact>
    Public Sub EsciEPulsantiDelleCartelle()
        Salva(Vl, "")
        ' The buttons two and six Tabs along open the folder browser.
        Mostra("Tab Tab space", "Browse For Folder")
        Mostra("Tab Tab Tab Tab Tab Tab space", "Browse For Folder")
        ' Three Tabs reach the exit: Stato still becomes 1, and the empty PathRPT stays empty.
        Esegui(Conf, "Tab Tab Tab Return")
        Assert.Equal("1", Valore("AutoUpdate", "Stato"))
        Assert.Equal("", Valore("Percorsi", "PathRPT"))
    End Sub

    <Fact>
    Public Sub InstallaIGruppiDalPiuBasso()
        Dim d As String = Scarica(7, "a.txt", "b.txt", "c.txt", "r.rpt")
        File.Copy(Path.Combine(Bin, "regsvr32.exe"), Path.Combine(d, "setup.exe"))
        Scarica(8, "d.txt")
        Dim sistema As String = Path.Combine(T, "sistema")
        ' Group 8 is listed first, as clsLog orders them, yet 7 is expected to be installed first.
        ' c.txt's destination is given without its leading slash and is expected in sistema.
        Gruppi(Gruppo(8, Cf("ClientFiles", Fl("d.txt"))),
               Gruppo(7, Cf("ClientFiles", Fl("a.txt", "ValvoLin", "sub"), Fl("b.txt", "EvviVel"), Fl("c.txt", "System", sistema.TrimStart("/"c))) &
                         Cf("ServerFiles Installed=""0""", Fl("r.rpt", "")) & Cf("SetupFile", Fl("setup.exe", ""))))
        ' This process runs for a minute unless it is ended; it is expected to be gone within a
        ' second of EvviVel's exit.
        Dim wrapper As Process = Processo("PrgWrapper")
        Dim p As Process = Avvia("EvviVel.exe")
        Try
            Rispondi(Agg, "Tab Return")
            Rispondi("ValvoLin Update", "Return")
            Assert.Equal("7:1", Storia())
            Finestra(Agg)
            ' Stato is polled for up to 20 × 300 ms = 6 s, and is expected at 2 between the two
            ' groups.
            For i As Integer = 1 To 20
                If Valore("AutoUpdate", "Stato") = "2" Then Exit For
                Threading.Thread.Sleep(300)
            Next
            Assert.Equal("2", Valore("AutoUpdate", "Stato"))
            Rispondi(Agg, "Tab Return")
            Rispondi("ValvoLin Update", "Return")
            Assert.True(p.WaitForExit(20000))
        Finally
            Termina(p)
        End Try
        Assert.True(wrapper.WaitForExit(1000))
        Assert.Equal("8:1 7:1", Storia())
        ' Each file should be at its destination: a.txt under Vl\sub, b.txt in Ev, r.rpt in the
        ' report folder, and d.txt in Vl.
        For Each f As String In {Path.Combine(Vl, "sub/a.txt"), Path.Combine(Ev, "b.txt"), Path.Combine(sistema, "c.txt"), Path.Combine(Rpt, "r.rpt"), Path.Combine(Vl, "d.txt")}
            Assert.True(File.Exists(f), f)
        Next
        ' The setup program ran once, with no arguments.
        Assert.Equal("setup " & vbLf, File.ReadAllText(Log))
        Assert.Equal("1", Valore("AutoUpdate", "Stato"))
    End Sub

    <Fact>
    Public Sub MessaggioPoiEsito1()
        ' A Messaggio container with messaggio:=1 shows the messages window; once that is
        ' answered, the Esito is 1.
        Gruppi(Gruppo(2, Cf("Messaggio", Fl("msg.txt", "")), messaggio:=1))
        Esegui("ValvoLin - Messaggi automatici", "Tab Return")
        Assert.Equal("2:1", Storia())
    End Sub

    <Fact>
    Public Sub SoloFileDelServerEsito3SenzaFinestre()
        ' This group holds server files only. With no steps passed, the run is expected to show no
        ' window, record Esito 3 and set Stato to 1.
        Gruppi(Gruppo(3, Cf("ServerUpdate", Fl("agg.exe", "")) & Cf("SelfUpdateServer", Fl("VelvirexServerUpdate.exe", ""))))
        Esegui()
        Assert.Equal("3:3", Storia())
        Assert.Equal("1", Valore("AutoUpdate", "Stato"))
    End Sub

    <Fact>
    Public Sub ErroriIgnoraProsegueRipetiLasciaInSospeso()
        Scarica(4, "d.txt")
        Gruppi(Gruppo(5, Cf("ClientFiles", Fl("manca.txt"))), Gruppo(4, Cf("ClientFiles", Fl("d.txt"))), Gruppo(3, Cf("ClientFiles", Fl("manca.txt"))))
        ' Group 3 fails, and Tab Return goes on (Esito 2). Group 4 installs (1). Group 5 fails,
        ' and Tab Tab Return leaves it pending, with no entry.
        Esegui(Agg, "Tab Return", "ValvoLin Update - Errori", "Tab Return", "ValvoLin Update", "Return",
               Agg, "Tab Return", "ValvoLin Update", "Return",
               Agg, "Tab Return", "ValvoLin Update - Errori", "Tab Tab Return")
        Assert.Equal("4:1 3:2", Storia())
        Assert.Equal("1", Valore("AutoUpdate", "Stato"))
        ' A file stands where the destination folder goes: the list of files fails, and that is an error too.
        File.WriteAllText(Path.Combine(Vl, "blocco"), "")
        Scarica(6, "e.txt")
        Gruppi(Gruppo(6, Cf("ClientFiles", Fl("e.txt", "ValvoLin", "blocco"))))
        ' The failed listing brings an EvviVel window before the updates window and after it.
        ' Going on from the errors window records 6:2.
        Esegui("EvviVel", "Return", Agg, "Tab Return", "EvviVel", "Return", "ValvoLin Update - Errori", "Tab Return", "ValvoLin Update", "Return")
        Assert.Equal("6:2 4:1 3:2", Storia())
    End Sub

    <Fact>
    Public Sub TecnoPhoneCallsBloccaLAggiornamento()
        Scarica(4, "d.txt")
        Gruppi(Gruppo(4, Cf("ClientFiles", Fl("d.txt"))))
        ' While a process of this name runs, EvviVel shows a window instead of updating: nothing
        ' is copied, no InfoSetup.xml is written, and Stato is 1.
        Dim telefonate As Process = Processo("TecnoPhoneCalls")
        Try
            Esegui("Aggiornamenti automatici", "Return")
        Finally
            Termina(telefonate)
        End Try
        Assert.False(File.Exists(Path.Combine(Vl, "d.txt")))
        Assert.False(File.Exists(Path.Combine(Vl, "InfoSetup.xml")))
        Assert.Equal("1", Valore("AutoUpdate", "Stato"))
    End Sub

    <Fact>
    Public Sub RegistraOcxExeEDllCrystalNet()
        Dim d As String = Scarica(6, "x.ocx", "DllCrystalNet.dll", "DllCrystalNet.tlb")
        File.Copy(Path.Combine(Bin, "regsvr32.exe"), Path.Combine(d, "srv.exe"))
        File.Copy(Path.Combine(Bin, "regsvr32.exe"), Path.Combine(Vl, "regasm.exe"))
        ' Group 7: DllCrystalNet.dll in a subfolder, beside its own regasm.exe.
        Scarica(7, "DllCrystalNet.dll", "DllCrystalNet.tlb")
        ' Each .dll is expected to be registered through the regasm.exe in its own destination
        ' folder: Vl for group 6, Vl\crystal for group 7.
        File.Copy(Path.Combine(Bin, "regsvr32.exe"), Path.Combine(Directory.CreateDirectory(Path.Combine(Vl, "crystal")).FullName, "regasm.exe"))
        Gruppi(Gruppo(7, Cf("ClientFiles", Fl("DllCrystalNet.dll", "ValvoLin", "crystal", True), Fl("DllCrystalNet.tlb", "ValvoLin", "crystal"))),
               Gruppo(6, Cf("ClientFiles", Fl("x.ocx", registrare:=True), Fl("srv.exe", registrare:=True), Fl("DllCrystalNet.dll", registrare:=True))))
        Esegui(Agg, "Tab Return", "ValvoLin Update", "Return", Agg, "Tab Return", "ValvoLin Update", "Return")
        Assert.Equal("7:1 6:1", Storia())
        Dim sotto As String = Path.Combine(Vl & "\crystal", "DllCrystalNet")
        ' The .ocx is unregistered and then registered silently, the .exe gets /regserver, and
        ' each .dll goes to its regasm with the .tlb beside it. The trailing line feed leaves a
        ' final "".
        Assert.Equal({"regsvr32 /u /s " & Vl & "\x.ocx", "regsvr32 /s " & Vl & "\x.ocx", "srv /regserver", "regasm " & Vl & "\DllCrystalNet.dll /tlb:" & Vl & "\DllCrystalNet.tlb", "regasm " & sotto & ".dll /tlb:" & sotto & ".tlb", ""}, File.ReadAllText(Log).Split(ControlChars.Lf))
        Assert.True(File.Exists(Path.Combine(Vl, "DllCrystalNet.tlb")))
        Assert.True(File.Exists(Path.Combine(Vl, "crystal", "DllCrystalNet.tlb")))
    End Sub

    <Fact>
    Public Sub AutoAggiornamentoLanciaSelfClientUpdate()
        Scarica(9, "EvviVel.exe")
        File.Copy(Path.Combine(Bin, "regsvr32.exe"), Path.Combine(Ev, "SelfClientUpdate.exe"))
        Gruppi(Gruppo(9, Cf("SelfUpdateClient", Fl("EvviVel.exe", ""))))
        ' One answer is enough: the program is expected to end after starting SelfClientUpdate.exe
        ' from Ev.
        Esegui(Agg, "Tab Return")
        ' The new EvviVel.exe is expected in Ev as EvviVelA.exe; its contents are the name Scarica
        ' wrote.
        Assert.Equal("EvviVel.exe", File.ReadAllText(Path.Combine(Ev, "EvviVelA.exe")))
        Assert.Equal("9:1", Storia(Path.Combine(Ev, "Temp.xml")))
        ' SelfClientUpdate may still be running when EvviVel exits, so its log is waited for, up
        ' to 50 × 200 ms = 10 s.
        For i As Integer = 1 To 50
            If File.Exists(Log) Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Assert.Equal("SelfClientUpdate " & vbLf, File.ReadAllText(Log))
    End Sub

    ''' <summary>The settings as ModuloAvvio.LeggiPath leaves them, for ClsNextVersion and ClsFile in this process.</summary>
    Private Sub Percorsi()
        ' These are EvviVel's Modulo fields, set directly because ClsNextVersion and ClsFile run
        ' in this process.
        Modulo.PathDownload = Dl & "\"
        Modulo.PathValvoLin = Vl & "\"
        Modulo.PathReport = Rpt & "\"
        Modulo.InfoDownload = Path.Combine(Dl, "Log/InfoDownload.xml")
        Modulo.InfoSetup = Path.Combine(Vl, "InfoSetup.xml")
        ' Errori outlives a test within the process, so it is emptied before being counted.
        Modulo.Errori.Clear()
    End Sub

    <Fact>
    Public Sub Regole_ProssimoGruppoEdEsito3()
        Percorsi()
        File.WriteAllText(Modulo.InfoSetup, "<Versioni><Versione Numero=""5""><Esito>1</Esito></Versione></Versioni>")
        Gruppi(Gruppo(12, Cf("ClientFiles", Fl("a.txt")), stato:=0), Gruppo(10, Cf("ClientFiles", Fl("a.txt"))), Gruppo(9, Cf("ClientFiles", Fl("a.txt")), stato:=0),
               Gruppo(7, Cf("SelfUpdateServer", Fl("s.exe", ""))), Gruppo(4, Cf("ClientFiles", Fl("a.txt"))))
        ' Group 4 is not above the installed 5 and is skipped. Group 7 has only server files and
        ' is recorded as 7:3. Group 9 has Stato 0 and is passed over, so 10 is returned.
        Assert.Equal(10L, New ClsNextVersion().GetVersionNumber)
        Assert.Equal("7:3 5:1", Storia())
    End Sub

    <Fact>
    Public Sub Regole_PercorsiFuoriDallaCartellaRifiutati()
        Percorsi()
        Scarica(2, "a.txt")
        ' This file sits in Dl itself, so a name climbing out of the group's folder would find
        ' something.
        File.WriteAllText(Path.Combine(Dl, "a.txt"), "fuori")
        ' There are three escapes: destination ../fuori, file ../a.txt, and a ServerFiles
        ' destination ../fuori. Each should add one error and create no folder.
        Gruppi(Gruppo(2, Cf("ClientFiles", Fl("a.txt", "ValvoLin", "../fuori"), Fl("../a.txt", "ValvoLin", "dentro")) & Cf("ServerFiles Installed=""0""", Fl("a.txt", "", "../fuori"))))
        Dim v As New ClsNextVersion
        For Each f As ClsFile In v.GetNewFiles
            f.Update(v)
        Next
        Assert.Equal(3, Modulo.Errori.Count)
        Assert.False(Directory.Exists(Path.Combine(T, "fuori")))
        Assert.False(Directory.Exists(Path.Combine(Vl, "dentro")))
    End Sub

End Class
