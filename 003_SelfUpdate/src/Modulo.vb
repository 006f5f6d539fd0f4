Imports Microsoft.Win32
Imports System.Threading


Module Modulo

    Sub main()
        Dim Target As String
        Dim InAttesa As Boolean

        Try
            If Registry.LocalMachine.OpenSubKey("Software\PriroRen\VelvirexServerUpdate") IsNot Nothing Then
                Target = Registry.LocalMachine.OpenSubKey("Software\PriroRen\VelvirexServerUpdate").GetValue("TargetDirVelvirexServerUpdate", "")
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
                ScriviRegistro(ex.ToString & vbCrLf & ex.Message())
            End Try

            IO.File.Copy(Target & "VelvirexServerUpdateA.exe", Target & "VelvirexServerUpdate.exe")
            Do
                InAttesa = False
                If IO.File.Exists(Target & "VelvirexServerUpdate.exe") = False Then
                    Thread.Sleep(1000)
                    InAttesa = True
                End If
            Loop Until InAttesa = False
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
