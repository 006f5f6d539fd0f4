Imports Microsoft.Win32
Imports System.Threading


Module Modulo

    Sub main()
        Dim Target As String
        Dim TryDelete As Boolean

        Try
            If Registry.LocalMachine.OpenSubKey("Software\PriroRen\VelvirexServerUpdate") IsNot Nothing Then
                Target = CType(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\PriroRen\VelvirexServerUpdate").GetValue("TargetDirVelvirexServerUpdate", ""), String)
            End If
        Catch ex As Exception
            ScriviRegistro(ex.ToString)
        End Try
        If Right(Target, 1) <> "\" Then Target = Target & "\"
        Try
            ' Waits for NET STOP to return, then gives the stopped process time to release its
            ' program file.
            Shell("NET STOP VelvirexServerUpdate", vbHide, True)
            Thread.Sleep(5000)
            Try
                ' A failed delete is only logged. File.Copy below does not overwrite, so if
                ' the old file remains it throws and the old service is started again.
                ' The old file goes only when its replacement is there.
                If IO.File.Exists(Target & "VelvirexServerUpdateA.exe") Then IO.File.Delete(Target & "VelvirexServerUpdate.exe")
            Catch ex As Exception
                ScriviRegistro(ex.ToString & Chr(13) & Chr(10) & ex.Message())
            End Try

            IO.File.Copy(Target & "VelvirexServerUpdateA.exe", Target & "VelvirexServerUpdate.exe")
            Do
                TryDelete = False
                If IO.File.Exists(Target & "VelvirexServerUpdate.exe") = False Then
                    Thread.Sleep(1000)
                    TryDelete = True
                End If
            Loop Until TryDelete = False
            ' The delivered copy is removed only after the new program file exists.
            IO.File.Delete(Target & "VelvirexServerUpdateA.exe")

        Catch ex As Exception
            ScriviRegistro(ex.ToString)
        Finally
            ' Started again whether or not the swap worked.
            Shell("NET START VelvirexServerUpdate", vbHide, True)
        End Try
        End
    End Sub

    Sub ScriviRegistro(ByVal Msg As String)
        Dim d As New EventLog

        If Not EventLog.SourceExists("VelvirexServerUpdate") Then
            EventLog.CreateEventSource("VelvirexServerUpdate", "Application")
        End If
        d.Source = "VelvirexServerUpdate"
        d.WriteEntry(Msg)
    End Sub


End Module
