' Stand-in for Windows' service control as the code calls it: NET START <name> and NET STOP <name>. A service
' is <name>.exe in the folder NET_SERVICES_DIR (default the folder of NET.exe), run under Mono's mono-service
' with the lock file <name>.lock beside it; STOP sends SIGTERM to the pid in the lock file (mono-service then
' stops the service) and waits a bounded time for it to end. Messages and exit codes as Windows' NET gives them.

Module Net

    Const Attesa As Integer = 30    ' secondi

    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.WriteLine("Sintassi: NET START|STOP <servizio>")
            Return 1
        End If
        Dim dir As String = Environment.GetEnvironmentVariable("NET_SERVICES_DIR")
        If dir = "" Then dir = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        Dim nome As String = args(1)
        Dim exe As String = Path.Combine(dir, nome & ".exe")
        Dim blocco As String = Path.Combine(dir, nome & ".lock")

        If Not File.Exists(exe) Then
            Console.WriteLine("The service name is invalid.")
            Console.WriteLine("More help is available by typing NET HELPMSG 2185.")
            Return 2
        End If

        Select Case args(0).ToUpper
            Case "START"
                If Processo(blocco, nome) <> 0 Then
                    Console.WriteLine("The requested service has already been started.")
                    Console.WriteLine("More help is available by typing NET HELPMSG 2182.")
                    Return 2
                End If
                ' Un servizio finito da sé (End) lascia il lock, che mono-service rifiuterebbe: è fermo, si toglie
                File.Delete(blocco)
                Console.WriteLine("The " & nome & " service is starting.")
                Dim psi As New ProcessStartInfo("mono-service", "-l:""" & blocco & """ -d:""" & dir & """ """ & exe & """")
                psi.UseShellExecute = False
                If Environment.GetEnvironmentVariable("MONO_IOMAP") = "" Then psi.EnvironmentVariables("MONO_IOMAP") = "all"
                Process.Start(psi).WaitForExit()
                ' mono-service va in background: si aspetta il suo pid nel file di lock e che gestisca SIGTERM
                If Attendi(Function() Pronto(Processo(blocco, nome))) Then
                    Console.WriteLine("The " & nome & " service was started successfully.")
                    Return 0
                End If
                Console.WriteLine("The " & nome & " service could not be started.")
                Return 2
            Case "STOP"
                Dim pid As Integer = Processo(blocco, nome)
                If pid = 0 Then
                    Console.WriteLine("The " & nome & " service is not started.")
                    Console.WriteLine("More help is available by typing NET HELPMSG 3521.")
                    Return 2
                End If
                Console.WriteLine("The " & nome & " service is stopping.")
                Attendi(Function() Pronto(pid))
                Process.Start("kill", "-TERM " & pid).WaitForExit()
                If Attendi(Function() Processo(blocco, nome) = 0) Then
                    File.Delete(blocco)
                    Console.WriteLine("The " & nome & " service was stopped successfully.")
                    Return 0
                End If
                Console.WriteLine("The " & nome & " service could not be stopped.")
                Return 2
            Case Else
                Console.WriteLine("Sintassi: NET START|STOP <servizio>")
                Return 1
        End Select
    End Function

    ' True appena la condizione è vera, False se non lo diventa entro Attesa secondi
    Private Function Attendi(ByVal condizione As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To Attesa * 10
            If condizione() Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    ' Il pid del servizio in esecuzione secondo il file di lock, 0 quando non gira
    Private Function Processo(ByVal blocco As String, ByVal nome As String) As Integer
        Dim pid As Integer
        Try
            If Not Integer.TryParse(File.ReadAllText(blocco).Trim, pid) Then Return 0
            If File.ReadAllText("/proc/" & pid & "/cmdline").Contains(nome & ".exe") Then Return pid
        Catch ex As IOException
        End Try
        Return 0
    End Function

    ' True quando il processo gestisce SIGTERM (mono-service ha messo i suoi gestori: lo stop chiama OnStop)
    Private Function Pronto(ByVal pid As Integer) As Boolean
        If pid = 0 Then Return False
        Try
            For Each riga As String In File.ReadAllLines("/proc/" & pid & "/status")
                If riga.StartsWith("SigCgt:") Then Return (Long.Parse(riga.Substring(7).Trim, Globalization.NumberStyles.HexNumber) And (1L << 14)) <> 0
            Next
        Catch ex As IOException
        End Try
        Return False
    End Function

End Module
