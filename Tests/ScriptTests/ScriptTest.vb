''' <summary>
''' EvviVel's database job: a group's Script.sql run on the SQL Server stand-in (stubs/SqlServer/setup, which must
''' be running: SQLSERVER_PORT and SQLSERVER_PASSWORD as for the script), through ClsNextVersion and ClsFile
''' as ModuloAvvio.Main runs them.
''' </summary>
Public Class ScriptTest
    Implements IDisposable

    ''' <summary>
    ''' The environment variable wins when set; the literal is used only when SQLSERVER_PORT is
    ''' absent, and the same value goes into both the test's own connections and the NomeSERVER
    ''' setting in Installa.
    ''' </summary>
    Private ReadOnly Porta As String = If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "5432")
    Private ReadOnly Password As String = If(Environment.GetEnvironmentVariable("SQLSERVER_PASSWORD"), "Velvirex")
    ' Lower case, as the server folds the names it is given unquoted.
    Private ReadOnly ConVersione As String = "scripttest_" & Guid.NewGuid.ToString("N").Substring(0, 8)
    ''' <summary>
    ''' This second database never gets a VersioneDB table, so the first test can check that the
    ''' script reaches only the database that has one.
    ''' </summary>
    Private ReadOnly SenzaVersione As String = ConVersione & "_no"
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "ScriptTest")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own pair of databases under
    ''' a fresh random suffix, and Dispose drops them after it.
    ''' </summary>
    Public Sub New()
        Esegui("Master", "CREATE DATABASE " & ConVersione, "CREATE DATABASE " & SenzaVersione)
        Esegui(ConVersione, "CREATE TABLE VersioneDB (Numero int)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Esegui("Master", "DROP DATABASE " & ConVersione & " WITH (FORCE)", "DROP DATABASE " & SenzaVersione & " WITH (FORCE)")
    End Sub

    Private Function Apri(ByVal db As String) As OdbcConnection
        ' Each call opens a new connection, and the caller owns it; Esegui and Valore close theirs
        ' through Using.
        Dim c As New OdbcConnection("Driver={SQL Server};Server=127.0.0.1;Port=" & Porta & ";Database=" & db & ";UID=sa;PWD=" & Password)
        c.Open()
        Return c
    End Function

    ''' <summary>
    ''' The commands run in order on one connection. The first one that fails throws and leaves the
    ''' rest unrun, so the constructor's CREATE TABLE never runs without its database.
    ''' </summary>
    Private Sub Esegui(ByVal db As String, ByVal ParamArray comandi() As String)
        Using c As OdbcConnection = Apri(db)
            For Each s As String In comandi
                Using cmd As New OdbcCommand(s, c)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Private Function Valore(ByVal db As String, ByVal query As String) As Object
        Using c As OdbcConnection = Apri(db), cmd As New OdbcCommand(query, c)
            ' ExecuteScalar gives the first column of the first row, which the tests turn into an
            ' Integer with CInt.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A group 7 whose only client file is this Script.sql (Nothing: none downloaded), installed as Main does; gives Errori.</summary>
    Private Function Installa(ByVal script As String) As ArrayList
        ' Cartella is the same path for every test, so it is wiped first; otherwise a Script.sql
        ' left by an earlier call would turn the missing-script case into a normal run.
        If Directory.Exists(Cartella) Then Directory.Delete(Cartella, True)
        Directory.CreateDirectory(Path.Combine(Cartella, "Download", "7"))
        Directory.CreateDirectory(Path.Combine(Cartella, "Download", "Log"))
        Directory.CreateDirectory(Path.Combine(Cartella, "ValvoLin"))
        ' With Nothing, no Script.sql is written, yet the log below still lists it, which gives
        ' the case of a script that was never downloaded.
        If script IsNot Nothing Then File.WriteAllText(Path.Combine(Cartella, "Download", "7", "Script.sql"), script)
        ' A log with a single group 7, complete (Stato 1), whose one client file Script.sql goes
        ' under ValvoLin.
        File.WriteAllText(Path.Combine(Cartella, "Download", "Log", "InfoDownload.xml"),
            "<Gruppi><Gruppo Numero=""7"" Stato=""1"" Messaggio=""0""><Descrizione>Script</Descrizione><ClientFiles>" &
            "<File RelativePath=""ValvoLin"" DestinationPath="""" Registare=""False"">Script.sql</File></ClientFiles></Gruppo></Gruppi>")
        ' These shared settings must be set before ClsNextVersion is built, because it reads them.
        PathDownload = Path.Combine(Cartella, "Download") & Path.DirectorySeparatorChar
        PathValvoLin = Path.Combine(Cartella, "ValvoLin") & Path.DirectorySeparatorChar
        InfoDownload = Path.Combine(PathDownload, "Log", "InfoDownload.xml")
        InfoSetup = Path.Combine(PathValvoLin, "InfoSetup.xml")
        ' The port goes in with the server's name, as the README tells.
        SaveSetting("ValvoLin", "Percorsi", "NomeSERVER", "127.0.0.1;Port=" & Porta)
        SaveSetting("ValvoLin", "Percorsi", "PasswordDB", Password)
        ' Errori is a shared list. Clearing it keeps errors from an earlier Installa out of this
        ' result. The list itself is returned, not a copy, so a later call clears what an earlier
        ' caller holds.
        Errori.Clear()
        Dim v As New ClsNextVersion
        Assert.Equal(7, v.GetVersionNumber)
        For Each f As ClsFile In v.GetNewFiles
            f.Update(v)
        Next
        ' As in Main, the version is marked Ok only when no file reported an error; the first test
        ' then reads Esito 1 for version 7 from InfoSetup.
        If Errori.Count = 0 Then v.ValidaAggiornamento(ClsNextVersion.EnumEsito.Ok, True)
        Return Errori
    End Function

    <Fact>
    Public Sub ScriptSoloSuiDatabaseConVersioneDB()
        ' GO splits the script into two batches, and an empty Errori means both ran.
        Assert.Empty(Installa("CREATE TABLE Prova (n int)" & vbCrLf & "GO" & vbCrLf & "INSERT INTO Prova VALUES (42)" & vbCrLf & "GO" & vbCrLf))
        Assert.Equal(42, CInt(Valore(ConVersione, "SELECT n FROM Prova")))
        Assert.Equal(0, CInt(Valore(SenzaVersione, "SELECT COUNT(*) FROM SysObjects WHERE Name='Prova'")))
        Dim x As New XmlDocument
        x.Load(InfoSetup)
        Assert.Equal("1", x.SelectSingleNode("/Versioni/Versione[@Numero=7]/Esito").InnerText)
    End Sub

    <Fact>
    Public Sub BatchInErroreOScriptMancanteElencati()
        Dim errori As ArrayList = Installa("SELECT * FROM NonEsiste" & vbCrLf & "GO" & vbCrLf)
        ' The name appears in lower case because the server folds the unquoted NonEsiste.
        Assert.Contains(errori.Cast(Of String), Function(e) e.StartsWith("Impossibile eseguire script database") And e.Contains("nonesiste"))
        ' The run is on a task with a 30 s limit, so a hang over the missing script fails the test
        ' instead of blocking it; the lambda reassigns errori.
        Assert.True(Threading.Tasks.Task.Run(Sub() errori = Installa(Nothing)).Wait(30000))
        Assert.Contains(errori.Cast(Of String), Function(e) e.StartsWith("Impossibile eseguire script database"))
    End Sub

End Class
