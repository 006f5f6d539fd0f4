''' <summary>
''' Test helper: runs a program of the root bin/ folder as a user does (under Mono, with MONO_IOMAP=all)
''' and answers its windows from outside with xdotool, on the display that DISPLAY names.
''' </summary>
Public Module Programma

    Public ReadOnly Radice As String = TrovaRadice()
    Public ReadOnly Bin As String = Path.Combine(Radice, "bin")

    Private Function TrovaRadice() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(d.FullName, "Velvirex.slnx"))
            d = d.Parent
        Loop
        Return d.FullName
    End Function

    ''' <summary>Starts bin/exe under Mono.</summary>
    Public Function Avvia(ByVal exe As String, Optional ByVal argomenti As String = "") As Process
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Bin, exe) & """ " & argomenti)
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    ''' <summary>Puts bin/ first on PATH, where the programs started from here look for the stand-ins NET and regsvr32.</summary>
    Public Sub BinNelPath()
        Dim p As String = Environment.GetEnvironmentVariable("PATH")
        If Not p.StartsWith(Bin) Then Environment.SetEnvironmentVariable("PATH", Bin & ":" & p)
    End Sub

    ''' <summary>Ends a program that a failed test left running, so that its windows do not answer the next test.</summary>
    Public Sub Termina(ByVal p As Process)
        If Not p.HasExited Then p.Kill()
        p.Dispose()
    End Sub

    ''' <summary>
    ''' A registry value as another process left it: Mono keeps the keys that this process opened in
    ''' memory, so the value is read in a new application domain, which reads the files anew.
    ''' </summary>
    Public Function Registro(ByVal radice As RegistryKey, ByVal chiave As String, ByVal nome As String) As Object
        Dim dominio As AppDomain = AppDomain.CreateDomain("Registro", Nothing, New AppDomainSetup With {.ApplicationBase = Path.GetDirectoryName(GetType(Programma).Assembly.Location)})
        Try
            dominio.SetData("richiesta", {radice.Name, chiave, nome})
            dominio.DoCallBack(AddressOf LetturaRegistro.Leggi)
            Return dominio.GetData("valore")
        Finally
            AppDomain.Unload(dominio)
        End Try
    End Function

    Public Function Xdotool(ByVal argomenti As String) As String
        Dim psi As New ProcessStartInfo("xdotool", argomenti)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            Dim testo As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return testo.Trim()
        End Using
    End Function

    ''' <summary>
    ''' The id of a visible window titled exactly so, other than the one given (a dialog bearing its
    ''' owner's title), waiting for it; "" when none shows in time.
    ''' </summary>
    Public Function Finestra(ByVal titolo As String, Optional ByVal secondi As Integer = 30, Optional ByVal tranne As String = "") As String
        Dim limite As Date = Now.AddSeconds(secondi)
        Do
            For Each id As String In Xdotool("search --onlyvisible --name ""^" & titolo & "$""").Split(ControlChars.Lf)
                If id <> "" And id <> tranne Then Return id
            Next
            Threading.Thread.Sleep(300)
        Loop While Now < limite
        Return ""
    End Function

    ''' <summary>Gives the window the focus and presses the keys (xdotool names: Return, Tab, ...).</summary>
    Public Sub Premi(ByVal id As String, ByVal tasti As String)
        Threading.Thread.Sleep(500)
        Xdotool("windowfocus --sync " & id)
        Xdotool("key --clearmodifiers " & tasti)
    End Sub

End Module

''' <summary>Runs in the application domain of Programma.Registro, apart from Programma's own start-up.</summary>
Public Class LetturaRegistro

    Public Shared Sub Leggi()
        Dim r() As String = AppDomain.CurrentDomain.GetData("richiesta")
        Dim radice As RegistryKey = If(r(0) = Registry.LocalMachine.Name, Registry.LocalMachine, Registry.CurrentUser)
        Using k As RegistryKey = radice.OpenSubKey(r(1))
            If k IsNot Nothing Then AppDomain.CurrentDomain.SetData("valore", k.GetValue(r(2)))
        End Using
    End Sub

End Class
