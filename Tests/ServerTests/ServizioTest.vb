Imports CaldaDor

''' <summary>
''' The jobs of the VelvirexServerUpdate service against the update server stand-in on 127.0.0.1, then the rules of
''' Log\InfoDownload.xml that EvviVel reads. The start, the download run and a ServerUpdate program go through
''' Functions as the service joins it; a refused VAT number and a self-update end the service's process (NET STOP,
''' End) and a failed transfer would stall it, so those start the service with the NET stand-in.
''' </summary>
Public Class ServizioTest
    Implements IDisposable

    Private Const Chiave As String = "Software\PriroRen\VelvirexServerUpdate"
    ''' <summary>
    ''' The server accepts this number only while Dati\PIva.txt holds it; one test rewrites that
    ''' file to get a refusal.
    ''' </summary>
    Private Const PIva As String = "01234567890"
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "ServerTest")
    Private ReadOnly Dati As String = Path.Combine(Cartella, "dati")
    Private ReadOnly Scaricati As String = Path.Combine(Cartella, "scaricati")
    Private ReadOnly Programmi As String = Path.Combine(Cartella, "programma")
    Private ReadOnly CartellaEventi As String = Path.Combine(Cartella, "eventi")
    Private Server As Process

    Public Sub New()
        ' Cartella is shared by every test, so each one starts from empty folders.
        If Directory.Exists(Cartella) Then Directory.Delete(Cartella, True)
        For Each d As String In {Dati, Scaricati, Programmi, CartellaEventi}
            Directory.CreateDirectory(d)
        Next
        File.WriteAllText(Path.Combine(Dati, "PIva.txt"), PIva & vbLf)
        ' The service's processes, started by this one, see the same.
        Environment.SetEnvironmentVariable("BITS_JOBS_DIR", Path.Combine(Cartella, "bits"))
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & CartellaEventi)
        BinNelPath()
        ' Port 0 lets the system pick a free port. The listener is stopped again so that
        ' UpdateServer.exe can bind the same port a moment later.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim porta As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(Chiave)
            k.SetValue("UrlDownload", "http://127.0.0.1:" & porta & "/upload/")
            k.SetValue("UrlSrvUpdate", "http://127.0.0.1:" & porta & "/RedirectService.asmx")
            k.SetValue("DownloadIntervalMs", 600000)
            ' Kept with a trailing backslash; the log's group folders are built on top of it in
            ' the form Scaricati & "\2\".
            k.SetValue("DirAggiornamenti", Scaricati & "\")
            k.SetValue("TargetDirVelvirexServerUpdate", Programmi)
            k.SetValue("PIVA", PIva)
        End Using
        ' The arguments are the data folder, quoted since the temp path may hold spaces, and the
        ' port.
        Server = Avvia("UpdateServer.exe", """" & Dati & """ " & porta)
        ' The loop polls until a TCP connect succeeds. After 15 s the When filter turns false, the
        ' SocketException escapes and the constructor fails.
        Dim limite As Date = Now.AddSeconds(15)
        Do
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", porta)
                End Using
                Exit Do
            Catch ex As Net.Sockets.SocketException When Now < limite
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The service is stopped even when the test never started it; ComandoNet does not check
        ' the outcome.
        ComandoNet("STOP")
        Termina(Server)
        ' False: no exception when the key is already gone.
        Registry.LocalMachine.DeleteSubKeyTree(Chiave, False)
    End Sub

    ''' <summary>Publishes group n on the server: each file "name:TipoFile", its content its name.</summary>
    Private Sub Pubblica(ByVal n As Integer, ByVal ParamArray files() As String)
        ' Gruppo.xml is a DataSet with one table named Table. Example: Pubblica(1, "Script.txt:1",
        ' "report.zip:2") gives two rows and the files Dati\1\Script.txt and Dati\1\report.zip,
        ' each holding its own name.
        Dim ds As New DataSet
        Dim t As DataTable = ds.Tables.Add("Table")
        For Each c As String In {"File", "Descrizione", "TipoFile", "Registrare", "DestinationPath", "RelativePath"}
            t.Columns.Add(c)
        Next
        Directory.CreateDirectory(Path.Combine(Dati, n.ToString))
        For Each f As String In files
            Dim nome As String = f.Split(":"c)(0)
            ' Only the name and the TipoFile vary; Registrare, DestinationPath and RelativePath
            ' are the same for every file.
            t.Rows.Add(nome, "Gruppo " & n, f.Split(":"c)(1), "False", "sub", "ValvoLin")
            File.WriteAllText(Path.Combine(Dati, n.ToString, nome), nome)
        Next
        ds.WriteXml(Path.Combine(Dati, n.ToString, "Gruppo.xml"))
    End Sub

    ''' <summary>Writes a program that, run, waits a second and then creates the file traccia.</summary>
    Private Sub ScriviProgramma(ByVal exe As String, ByVal traccia As String)
        ' The assembly is emitted in memory and saved as a console exe in the folder of exe; its
        ' Main only sleeps 1000 ms and then writes an empty file at traccia.
        Dim nome As New Reflection.AssemblyName(Path.GetFileNameWithoutExtension(exe))
        Dim a As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(nome, AssemblyBuilderAccess.Save, Path.GetDirectoryName(exe))
        Dim t As TypeBuilder = a.DefineDynamicModule(nome.Name, Path.GetFileName(exe)).DefineType("Programma")
        Dim main As MethodBuilder = t.DefineMethod("Main", Reflection.MethodAttributes.Public Or Reflection.MethodAttributes.Static)
        Dim il As ILGenerator = main.GetILGenerator()
        il.Emit(OpCodes.Ldc_I4, 1000)
        ' The Integer argument list selects Sleep(Int32) rather than Sleep(TimeSpan).
        il.Emit(OpCodes.Call, GetType(Threading.Thread).GetMethod("Sleep", {GetType(Integer)}))
        il.Emit(OpCodes.Ldstr, traccia)
        il.Emit(OpCodes.Ldstr, "")
        il.Emit(OpCodes.Call, GetType(File).GetMethod("WriteAllText", {GetType(String), GetType(String)}))
        il.Emit(OpCodes.Ret)
        ' CreateType must run before Save, or the type would not be written out; the entry point
        ' makes the saved file runnable.
        t.CreateType()
        a.SetEntryPoint(main, PEFileKinds.ConsoleApplication)
        a.Save(Path.GetFileName(exe))
    End Sub

    ''' <summary>NET START/STOP of the service; its output is not read: the service's process holds it while it runs.</summary>
    Private Sub ComandoNet(ByVal comando As String)
        Using p As Process = Process.Start(New ProcessStartInfo(Path.Combine(Bin, "NET"), comando & " VelvirexServerUpdate") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            ' The wait has no time limit, so a NET that hangs blocks the test.
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>Starts the service as NET START does; True once its process has ended within the seconds given.</summary>
    Private Function ServizioFinito(ByVal secondi As Integer) As Boolean
        ComandoNet("START")
        ' The lock file in Bin holds the service's process id; Trim removes the trailing newline
        ' before the id becomes a /proc path.
        Dim pid As String = File.ReadAllText(Path.Combine(Bin, "VelvirexServerUpdate.lock")).Trim
        Dim limite As Date = Now.AddSeconds(secondi)
        ' On Linux /proc/<pid> exists only while that process lives, so its disappearance means
        ' the service ended.
        Do While Directory.Exists("/proc/" & pid)
            If Now > limite Then Return False
            Threading.Thread.Sleep(200)
        Loop
        Return True
    End Function

    ''' <summary>True once the file is there, waiting up to the seconds given.</summary>
    Private Function AttendiFile(ByVal percorso As String, ByVal secondi As Integer) As Boolean
        Dim limite As Date = Now.AddSeconds(secondi)
        Do Until File.Exists(percorso) Or Now > limite
            Threading.Thread.Sleep(200)
        Loop
        ' Checked once more after the loop, since the loop also stops when time runs out.
        Return File.Exists(percorso)
    End Function

    Private Function LeggiLog() As XmlDocument
        Dim doc As New XmlDocument
        doc.Load(Path.Combine(Scaricati, "Log", "InfoDownload.xml"))
        Return doc
    End Function

    Private Function Eventi() As String
        Dim testo As String = ""
        ' Every file under the event-log folder is joined into one text, so a message can be found
        ' without knowing which log file got it.
        For Each f As String In Directory.GetFiles(CartellaEventi, "*", SearchOption.AllDirectories)
            testo &= File.ReadAllText(f)
        Next
        Return testo
    End Function

    Private Sub Scarica()
        ' The download cycle runs inside the test process, so the asserts that follow see its
        ' finished result.
        Dim f As New Functions
        f.InizializzaBITS()
        f.Controlla(False)
    End Sub

    <Fact>
    Public Sub AllAvvioAnnullaIJobRimastiETogliendoIlGruppoDalLog()
        Dim m As New BITS.Manager
        ' The name and the "3" description are those of a job the service made for a.dll of group
        ' 3; the other job belongs to nobody in the log.
        Dim rimasto As BITS.Job = m.CreateJob("ValvoLin_a.dll", "3")
        Dim altrui As BITS.Job = m.CreateJob("Altro", "")
        Dim log As New clsLog
        log.Open()
        ' Group 2's job id matches no BITS job, while group 3's id is that of rimasto.
        log.AddNew(2, Now, Guid.NewGuid.ToString, "due", 1, "b.dll", "False", "", "ValvoLin", Scaricati & "\2\")
        log.AddNew(3, Now, rimasto.ID.ToString, "tre", 1, "a.dll", "False", "", "ValvoLin", Scaricati & "\3\")
        log.Close()

        Call New Functions().InizializzaBITS()

        ' InizializzaBITS cancelled the job the log held for group 3 and removed that group from
        ' the log, while the unrelated job and group 2, which had no live job, remain.
        Assert.Null(m.GetJob(rimasto.ID))
        Assert.NotNull(m.GetJob(altrui.ID))
        Assert.Equal({"2"}, LeggiLog.SelectNodes("//Gruppo/@Numero").Cast(Of XmlNode).Select(Function(x) x.Value))
    End Sub

    <Fact>
    Public Sub DueGruppiArrivanoRinominatiEIlServerLoSa()
        Pubblica(1, "Script.txt:1", "report.zip:2")
        Pubblica(2, "a.dll:1")
        Scarica()

        ' Files are renamed on arrival: Script.txt becomes Script.sql and report.zip becomes
        ' report.rpt.
        Assert.Equal({"report.rpt", "Script.sql"}, Directory.GetFiles(Path.Combine(Scaricati, "1")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.True(File.Exists(Path.Combine(Scaricati, "2", "a.dll")))
        Dim g As XmlElement = LeggiLog.SelectSingleNode("//Gruppo[@Numero=1]")
        Assert.Equal("1", g.GetAttribute("Stato"))
        Assert.NotEqual("--", g("DataFine").InnerText)
        Assert.Equal("Script.sql", g.SelectSingleNode("ClientFiles/File[@Stato=1]").InnerText)
        ' TipoFile 1 lands under ClientFiles and TipoFile 2 under ServerFiles.
        Assert.Equal("report.rpt", g.SelectSingleNode("ServerFiles/File[@Stato=1]").InnerText)
        ' UpdateLog.txt gets one line per group, in group order. The first tab-separated field is
        ' dropped, so each line compares as group, tab, PIva.
        Assert.Equal({"1" & vbTab & PIva, "2" & vbTab & PIva}, File.ReadAllLines(Path.Combine(Dati, "UpdateLog.txt")).Select(Function(r) r.Substring(r.IndexOf(vbTab) + 1)))
    End Sub

    <Fact>
    Public Sub PartitaIvaRifiutataFermaIlServizio()
        ' The server's number now differs from the PIVA in the registry.
        File.WriteAllText(Path.Combine(Dati, "PIva.txt"), "99999999999" & vbLf)
        Pubblica(1, "a.dll:1")
        Assert.True(ServizioFinito(30))
        ' The refusal came before any download, so group 1's folder was never created.
        Assert.False(Directory.Exists(Path.Combine(Scaricati, "1")))
    End Sub

    <Fact>
    Public Sub UnTrasferimentoFallitoVaNelRegistroEventiEIlGruppoDopoArriva()
        Pubblica(1, "a.dll:1", "manca.dll:1")
        ' Gruppo.xml still lists manca.dll, but the server no longer has it, so its transfer gets
        ' HTTP 404.
        File.Delete(Path.Combine(Dati, "1", "manca.dll"))
        Pubblica(2, "b.dll:1")
        ComandoNet("START")
        ' Only group 2 can complete: the server hears of it once it is complete in the log.
        Assert.True(AttendiFile(Path.Combine(Dati, "UpdateLog.txt"), 30))
        Assert.Contains("Errore in trasferimento job: HTTP 404", Eventi())
        ' Group 1 keeps Stato 0 because one of its files never arrived.
        Assert.Equal("0", LeggiLog.SelectSingleNode("//Gruppo[@Numero=1]/@Stato").Value)
        Assert.Equal("1", LeggiLog.SelectSingleNode("//Gruppo[@Numero=2]/@Stato").Value)
    End Sub

    <Fact>
    Public Sub UnProgrammaServerUpdateVieneEseguitoEAtteso()
        Pubblica(1, "agg.exe:7")
        ScriviProgramma(Path.Combine(Dati, "1", "agg.exe"), Path.Combine(Cartella, "eseguito"))
        ' The program sleeps a second before writing its file, so finding the file right after
        ' Scarica shows that Scarica waited for it to end.
        Scarica()
        Assert.True(File.Exists(Path.Combine(Cartella, "eseguito")))
    End Sub

    <Fact>
    Public Sub SelfUpdateServerCopiatoEAvviatoSelfServerUpdate()
        Pubblica(1, "VelvirexServerUpdate.exe:4")
        ScriviProgramma(Path.Combine(Programmi, "SelfServerUpdate.exe"), Path.Combine(Cartella, "avviato"))
        Assert.True(ServizioFinito(30))
        ' Downloaded content equals the file name, so this shows that the published exe was copied
        ' into the program folder with the A suffix.
        Assert.Equal("VelvirexServerUpdate.exe", File.ReadAllText(Path.Combine(Programmi, "VelvirexServerUpdateA.exe")))
        Assert.True(AttendiFile(Path.Combine(Cartella, "avviato"), 10))
    End Sub

    <Fact>
    Public Sub Log_PiuRecentePrimaMessaggioSempreStatoSoloACompleto()
        Dim log As New clsLog
        log.Open()
        ' An empty log gives group number 0.
        Assert.Equal(0L, log.GetLastGroupNumber)
        log.AddNew(1, Now, "a", "uno", 1, "x.zip", "True", "sub", "ValvoLin", Scaricati & "\1\")
        ' TipoFile 6 puts msg.txt under Messaggio/File and sets group 1's Messaggio attribute to
        ' 1.
        log.AddNew(1, Now, "b", "uno", 6, "msg.txt", "False", "", "", Scaricati & "\1\")
        log.AddNew(2, Now, "c", "due", 2, "Script.txt", "False", "", "", Scaricati & "\2\")
        ' Job b of group 1 is still open, so a returns -1 and group 1 stays at Stato 0 with
        ' DataFine "--", while file a is marked Stato 1.
        Assert.Equal(-1L, log.ValidateJob("a"))
        log.Close()
        Dim g As XmlElement = LeggiLog.SelectSingleNode("//Gruppo[@Numero=1]")
        Assert.Equal({"0", "--", "1"}, {g.GetAttribute("Stato"), g("DataFine").InnerText, g.SelectSingleNode("ClientFiles/File/@Stato").Value})

        log.Open()
        ' When b closes, group 1 is complete and ValidateJob returns its number. Group 2's only
        ' job c returns 2, and an unknown id returns -1.
        Assert.Equal(1L, log.ValidateJob("b"))
        Assert.Equal(2L, log.ValidateJob("c"))
        Assert.Equal(-1L, log.ValidateJob("z"))
        Assert.Equal(2L, log.GetLastGroupNumber)
        log.Close()
        Dim doc As XmlDocument = LeggiLog()
        ' Groups are stored newest first: group 2 (Messaggio 0, Stato 1), then group 1 (Messaggio
        ' 1, Stato 1).
        Assert.Equal({"2 0 1", "1 1 1"}, doc.SelectNodes("/Gruppi/Gruppo").Cast(Of XmlElement).Select(Function(x) x.GetAttribute("Numero") & " " & x.GetAttribute("Messaggio") & " " & x.GetAttribute("Stato")))
        Dim nome = Function(x As String) doc.SelectSingleNode(x).InnerText
        ' Renaming depends on the extension, not the type: x.zip of type 1 becomes x.rpt, and
        ' Script.txt of type 2 becomes Script.sql under ServerFiles with Installed=0.
        Assert.Equal({"x.rpt", "msg.txt", "Script.sql"}, {nome("//Gruppo[@Numero=1]/ClientFiles/File"), nome("//Gruppo[@Numero=1]/Messaggio/File"), nome("//Gruppo[@Numero=2]/ServerFiles[@Installed=0]/File")})
        ' EvviVel takes the last complete group above the installed one, in document order: the lowest
        Dim pronti As XmlNodeList = doc.SelectNodes("descendant::Gruppo[@Numero>0 and @Stato=1]")
        Assert.Equal("1", pronti(pronti.Count - 1).Attributes("Numero").Value)
        ' The Registrare argument "True" is stored in an attribute named Registare.
        Assert.Equal("True", doc.SelectSingleNode("//File[@JobID='a']/@Registare").Value)
    End Sub

End Class
