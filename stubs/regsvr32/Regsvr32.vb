' Stand-in for Windows' COM registration tools as EvviVel calls them: regsvr32 [/u] [/s] <file> and, copied
' beside DllCrystalNet.dll as regasm.exe, regasm <file> /tlb:<file>. Each call appends one line to the file that
' REGSVR32_LOG names (default regsvr32.log beside the exe): the program's own name and its arguments. A file
' to register that is not there (an argument other than a switch like /s, /regserver or /tlb:<file>) is refused
' with exit code 3, as regsvr32 does when it cannot load a module.

Module Regsvr32

    Function Main(ByVal args() As String) As Integer
        Dim registro As String = Environment.GetEnvironmentVariable("REGSVR32_LOG")
        Dim exe As String = Reflection.Assembly.GetExecutingAssembly().Location
        If registro = "" Then registro = Path.Combine(Path.GetDirectoryName(exe), "regsvr32.log")
        File.AppendAllText(registro, Path.GetFileNameWithoutExtension(exe) & " " & String.Join(" ", args) & vbLf)
        For Each a As String In args
            If Not Text.RegularExpressions.Regex.IsMatch(a, "^/[A-Za-z]+(:.*)?$") AndAlso Not File.Exists(a) Then
                Console.Error.WriteLine("Impossibile caricare il modulo " & a)
                Return 3
            End If
        Next
        Return 0
    End Function

End Module
