Imports Microsoft.Win32.Registry
Imports Microsoft.Win32
Imports System.IO
Imports System.Data
Imports System.Data.Odbc

''' <summary>
''' One file entry of a downloaded version group: the constructor works out where the file lies in
''' the download folder and, for Client and Server entries, where it goes; Update then installs it
''' by its TipoFile.
''' </summary>
Public Class ClsFile
    Public Enum TipoFile As Long
        Client = 1
        Server = 2
        Setup = 3
        SelfUpdateServer = 4
        SelfUpdateClient = 5
        Messaggio = 6
        ServerUpdate = 7
    End Enum

    ''' <summary>
    ''' Chooses the branch Update takes; only Client, Server, Setup and SelfUpdateClient have a
    ''' branch there, so other kinds do nothing.
    ''' </summary>
    Dim Tipo As TipoFile
    ''' <summary>
    ''' When True, a Client file is registered after copying instead of only copied.
    ''' </summary>
    Dim Registrare As Boolean

    Dim SourcePath As String
    ''' <summary>
    ''' Stays Nothing for kinds other than Client and Server, and for a Client entry whose
    ''' RelativePath matches none of the three roots.
    ''' </summary>
    Dim DestinationPath As String

    Sub New(ByVal InfoFile As Xml.XmlNode, ByVal FileType As TipoFile, ByVal version As Long)
        Dim PathRelativo As String
        Tipo = FileType
        Try
            ' The attribute text is converted to Boolean; a missing attribute or text that is not
            ' a Boolean raises, and the entry is then treated as not to be registered.
            Registrare = InfoFile.Attributes("Registare").Value
        Catch ex As Exception
            Registrare = False
        End Try
        ' Each version downloads into its own subfolder: with version 12 and file name a.dll,
        ' SourcePath is PathDownload\12\a.dll.
        Dim SourceBase As String = IO.Path.Combine(PathDownload, version)
        Dim DestinationBase As String = Nothing
        SourcePath = IO.Path.Combine(SourceBase, InfoFile.InnerText)
        ' A Client entry picks a root by RelativePath and adds the DestinationPath attribute as a
        ' subfolder; a missing attribute raises out of the constructor.
        If Tipo = TipoFile.Client Then
            PathRelativo = InfoFile.Attributes("RelativePath").Value
            Select Case PathRelativo
                Case "ValvoLin"
                    DestinationBase = PathValvoLin
                    DestinationPath = IO.Path.Combine(IO.Path.Combine(PathValvoLin, InfoFile.Attributes("DestinationPath").Value), InfoFile.InnerText)
                Case "EvviVel"
                    DestinationBase = PathEvviVel
                    DestinationPath = IO.Path.Combine(IO.Path.Combine(PathEvviVel, InfoFile.Attributes("DestinationPath").Value), InfoFile.InnerText)
                Case "System"
                    DestinationBase = PathSystem
                    DestinationPath = IO.Path.Combine(IO.Path.Combine(PathSystem, InfoFile.Attributes("DestinationPath").Value), InfoFile.InnerText)
            End Select
        End If

        ' Server entries go under PathReport, inside the subfolder named by DestinationPath.
        If Tipo = TipoFile.Server Then
            DestinationBase = PathReport
            DestinationPath = IO.Path.Combine(IO.Path.Combine(PathReport, InfoFile.Attributes("DestinationPath").Value), InfoFile.InnerText)
        End If

        ' Rejects entries whose file name or DestinationPath climbs out of its base, such as
        ' ..\..\x.dll, by clearing both paths so Update has nothing to copy; when there is no
        ' destination only the source is checked.
        If Not IsInsideFolder(SourceBase, SourcePath) OrElse (DestinationPath IsNot Nothing AndAlso Not IsInsideFolder(DestinationBase, DestinationPath)) Then
            SourcePath = Nothing
            DestinationPath = Nothing
        End If

        ' Nothing compares equal to an empty string in VB, so entries with no destination skip
        ' this; otherwise the destination folder exists before Update runs.
        If Directory.Exists(Path.GetDirectoryName(DestinationPath)) = False And DestinationPath <> "" Then Directory.CreateDirectory(Path.GetDirectoryName(DestinationPath))
    End Sub

    ''' <summary>
    ''' Both paths are resolved to full form and compared by prefix, ignoring case; the base gets
    ''' one trailing separator so that PathDownload\12 does not accept PathDownload\123\a.dll. An
    ''' empty base means the current folder, and a path that cannot be resolved counts as outside.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal BaseDir As String, ByVal FullPath As String) As Boolean
        Try
            If String.IsNullOrEmpty(BaseDir) Then BaseDir = "."
            Dim Root As String = Path.GetFullPath(BaseDir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            Return Path.GetFullPath(FullPath).StartsWith(Root, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Failures are handled in place: Kill errors are ignored, a PDF that cannot be opened shows a
    ''' message box, and the rest go to Errori. NewVersion is used only by SelfUpdateClient, which
    ''' ends the whole process on success.
    ''' </summary>
    Sub Update(ByRef NewVersion As ClsNextVersion)
        Select Case Tipo
            Case TipoFile.Client
                ' Type libraries are skipped here; the DllCrystalNet branch copies its own .tlb
                ' beside the DLL.
                If InStr(DestinationPath, ".tlb", CompareMethod.Text) = 0 Then
                    ' A PDF is opened from the download folder with its associated program and is
                    ' not copied.
                    If InStr(DestinationPath, ".pdf", CompareMethod.Text) Then
                        Try
                            Process.Start(SourcePath)
                        Catch ex As Exception
                            MsgBox("Impossibile aprire le istruzione per l'aggiornamento, scaricarle dal sito internet", MsgBoxStyle.Exclamation)
                        End Try
                    ElseIf Registrare Then
                        ' Prefixing \ anchors the match at the start of the file name, so
                        ' DllCrystalNet.dll matches but MyDllCrystalNet.dll does not.
                        If InStr("\" & IO.Path.GetFileName(DestinationPath), "\DllCrystalNet.dll", CompareMethod.Text) Then
                            Dim TlbPath As String
                            Try
                                Try
                                    Kill(DestinationPath)
                                Catch ex As Exception

                                End Try
                                File.Copy(SourcePath, DestinationPath, True)
                                ' The type library is taken from beside the downloaded DLL:
                                ' Replace turns each case-sensitive .dll into .tlb, so
                                ' DllCrystalNet.dll gives DllCrystalNet.tlb in both folders.
                                Dim TlbFile As String = Replace(SourcePath, ".dll", ".tlb")
                                TlbPath = Replace(DestinationPath, ".dll", ".tlb")
                                Try
                                    Kill(TlbPath)
                                Catch ex As Exception

                                End Try
                                File.Copy(TlbFile, TlbPath, True)

                            Catch ex As Exception
                                ' A failed copy does not skip the registration that follows.
                                Errori.Add("Impossibile copiare il seguente file:" & vbCrLf & DestinationPath & vbCrLf & ex.Message)
                            End Try
                            Try
                                ' Uses the regasm.exe in the destination folder itself, passing
                                ' the DLL and writing the type library to TlbPath; Shell waits for
                                ' it to finish.
                                Dim CommandRegister As String = """" & IO.Path.GetDirectoryName(DestinationPath) & "\regasm.exe"" """ & DestinationPath & """ /tlb:""" & TlbPath & """"
                                Shell(CommandRegister, AppWinStyle.Hide, True)
                            Catch ex As Exception
                                Errori.Add("Impossibile registrare il file:" & vbCrLf & DestinationPath & vbCrLf & ex.Message)
                            End Try
                        ElseIf InStr(DestinationPath, ".exe", CompareMethod.Text) Then
                            Try
                                Kill(DestinationPath)
                            Catch ex As Exception

                            End Try
                            Try
                                File.Copy(SourcePath, DestinationPath, True)
                            Catch ex As Exception
                                Errori.Add("Impossibile copiare il seguente file:" & vbCrLf & DestinationPath & vbCrLf & ex.Message)
                            End Try
                            Try
                                Dim Comando As String = """" & DestinationPath & """" & " /regserver"
                                Shell(Comando, AppWinStyle.Hide, True)
                            Catch ex As Exception
                                Errori.Add("Impossibile registrare il file:" & vbCrLf & DestinationPath & vbCrLf & ex.Message)
                            End Try
                        Else
                            'registrazione OCX
                            Dim Comando As String
                            Try
                                ' The old copy is unregistered before it is deleted; if either
                                ' step fails, the copy below still overwrites it.
                                Comando = "regsvr32 /u /s """ & DestinationPath & """"
                                Shell(Comando, AppWinStyle.Hide, True)
                                Kill(DestinationPath)
                            Catch ex As Exception

                            End Try
                            Try
                                File.Copy(SourcePath, DestinationPath, True)
                            Catch ex As Exception
                                Errori.Add("Impossibile copiare il seguente file:" & vbCrLf & DestinationPath & vbCrLf & ex.Message)
                            End Try
                            Try
                                ' Registers the new copy silently and waits for regsvr32 to end.
                                Comando = "regsvr32 /s """ & DestinationPath & """"
                                Shell(Comando, AppWinStyle.Hide, True)
                            Catch ex As Exception
                                Errori.Add("Impossibile registrare il file:" & vbCrLf & DestinationPath & vbCrLf & ex.Message)
                            End Try
                        End If
                    ElseIf InStr(DestinationPath, "Script.sql", CompareMethod.Text) Then
                        Dim sCon As New OdbcConnection
                        Try
                            Dim sCmd As New OdbcCommand
                            Dim sRsDBs As OdbcDataReader
                            Dim NomeServer As String = GetSetting("ValvoLin", "Percorsi", "NomeSERVER")
                            Dim Password As String = GetSetting("ValvoLin", "Percorsi", "PasswordDB")
                            sCon.ConnectionString = "Driver={SQL Server};Server=" & NomeServer & ";Database=Master;Persist Security Info=True;PWD=" & Password & ";UID=sa"
                            sCon.Open()
                            sCmd.CommandText = "SELECT name FROM sysdatabases WHERE UPPER(name)<>'MASTER' AND UPPER(name)<>'MODEL' AND UPPER(name)<>'MSDB' AND UPPER(name)<>'NORTHWIND' AND UPPER(name)<>'PUBS' AND UPPER(name)<>'TEMPDB' ORDER BY NAME"
                            sCmd.Connection = sCon
                            sRsDBs = sCmd.ExecuteReader
                            Do While sRsDBs.Read
                                ' Each database gets its own connection in AggiornaDati while this
                                ' reader stays open on master.
                                AggiornaDati(NomeServer, sRsDBs("Name"), Password, SourcePath)
                            Loop
                            sRsDBs.Close()
                            sCon.Close()
                        Catch ex As Exception
                            sCon.Close()
                            Errori.Add("Impossibile eseguire script database" & vbCrLf & ex.Message)
                        End Try
                    Else
                        Try
                            Kill(DestinationPath)
                        Catch ex As Exception

                        End Try
                        Try
                            File.Copy(SourcePath, DestinationPath, True)
                        Catch ex As Exception
                            Errori.Add("Impossibile copiare il seguente file:" & vbCrLf & DestinationPath & vbCrLf & ex.Message)
                        End Try
                    End If
                End If

            ' Copied without overwrite, so the copy succeeds only when Kill removed the old file
            ' or none existed.
            Case TipoFile.Server
                Try
                    Kill(DestinationPath)
                Catch exk As Exception

                End Try
                Try
                    File.Copy(SourcePath, DestinationPath)
                Catch exf As Exception
                    Errori.Add("Impossibile copiare il seguente file sul server:" & vbCrLf & DestinationPath & vbCrLf & exf.Message)
                End Try

            Case TipoFile.Setup
                Try
                    ' Runs the downloaded installer in place and waits until it exits.
                    Shell(SourcePath, AppWinStyle.NormalFocus, True)
                Catch ex As Exception
                    Errori.Add("Impossibile eseguire il seguente file:" & vbCrLf & SourcePath & vbCrLf & ex.Message)
                End Try

            Case TipoFile.SelfUpdateClient
                Try
                    Dim TargetDir As String
                    ' The install folder is read from TargetDirEvviVel under the current user,
                    ' falling back to the executable's folder; a missing key is created and seeded
                    ' with that folder.
                    Dim Key As RegistryKey = CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\EvviVel")
                    If IsNothing(Key) = False Then
                        Try
                            TargetDir = Key.GetValue("TargetDirEvviVel", System.IO.Path.GetDirectoryName(Application.ExecutablePath))
                        Catch exrg As Exception
                            TargetDir = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
                        End Try
                        Key.Close()
                    Else
                        TargetDir = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
                        Try
                            CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\EvviVel").Close()
                            Dim myReg As RegistryKey = CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\EvviVel", True)
                            myReg.SetValue("TargetDirEvviVel", TargetDir)
                            myReg.Close()
                        Catch exr As Exception

                        End Try

                    End If
                    TargetDir = Mb(TargetDir)
                    Try
                        Kill(TargetDir & "EvviVelA.exe")
                    Catch exk As Exception

                    End Try
                    ' The new program is written as EvviVelA.exe in the target folder; a failed
                    ' copy jumps to the outer Catch and the process keeps running.
                    File.Copy(SourcePath, TargetDir & "EvviVelA.exe")
                    Try
                        Kill(TargetDir & "Temp.xml")
                    Catch ex As Exception

                    End Try
                    ' The version is recorded as Ok in Temp.xml, not InfoSetup, before
                    ' SelfClientUpdate.exe starts without waiting and End stops this process;
                    ' nothing after End runs, so the record must come first.
                    NewVersion.ValidaAggiornamento(ClsNextVersion.EnumEsito.Ok, False)
                    Call Shell(IO.Path.GetFullPath(TargetDir & "SelfClientUpdate.exe"), AppWinStyle.NormalFocus)
                    End

                Catch ex As Exception
                    Errori.Add(ex.Message & vbCrLf & ex.ToString)
                End Try

        End Select
    End Sub

    ''' <summary>
    ''' Runs a SQL script file against one database, and only if that database has a VersioneDB
    ''' object.
    ''' </summary>
    Private Sub AggiornaDati(ByVal NomeServer As String, ByVal NomeDB As String, ByVal PasswordDB As String, ByVal PercorsoFile As String)
        Dim sCon As New OdbcConnection
        Dim sCmd As New OdbcCommand
        Dim sqlCmd As String
        Dim sRsVer As OdbcDataReader
        Dim linea As String
        Try
            sCon.ConnectionString = "Driver={SQL Server};Server=" & NomeServer & ";Database=" & NomeDB & ";Persist Security Info=True;PWD=" & PasswordDB & ";UID=sa"
            sCon.Open()

            sCmd.Connection = sCon
            sqlCmd = "SELECT * FROM SysObjects WHERE Name='VersioneDB'"
            sCmd.CommandText = sqlCmd
            sRsVer = sCmd.ExecuteReader
            If sRsVer.HasRows = False Then
                sRsVer.Close()
                sCon.Close()
                Exit Sub
            End If
            sRsVer.Close()

            ' A script that another PC holds is tried again each second, for five minutes at most; a missing one not at all.
            Dim Limite As Date = Now.AddMinutes(5)
            Do
                Try
                    ' File number 1 is fixed, and LockRead keeps other readers out while the
                    ' script runs; once retrying stops, the error goes to the outer Catch and into
                    ' Errori.
                    FileOpen(1, PercorsoFile, OpenMode.Input, OpenAccess.Read, OpenShare.LockRead)
                    Exit Do
                Catch ex1 As Exception When File.Exists(PercorsoFile) AndAlso Now < Limite
                    Threading.Thread.Sleep(1000)
                End Try
            Loop
            sqlCmd = ""
            Do
                ' Batches split on lines that read only GO, in any case: the lines CREATE TABLE T
                ' (A int), go, INSERT INTO T VALUES (1) give two ExecuteNonQuery calls, the second
                ' after the loop. EOF is tested after each read, so an empty file raises and is
                ' recorded.
                linea = LineInput(1)
                If Trim(UCase(linea)) = "GO" Then
                    sCmd.CommandText = sqlCmd
                    sCmd.ExecuteNonQuery()
                    sqlCmd = ""
                Else
                    ' Lines are joined with a space, so a statement spread over lines keeps its
                    ' words apart.
                    sqlCmd = sqlCmd & " " & linea
                End If
            Loop While EOF(1) = False
            ' The last batch, when no GO follows it.
            If Trim(sqlCmd) <> "" Then sCmd.CommandText = sqlCmd : sCmd.ExecuteNonQuery()
            FileClose(1)
            sCon.Close()

        Catch ex As Exception
            FileClose(1)
            sCon.Close()
            Errori.Add("Impossibile eseguire script database" & vbCrLf & ex.Message)
        End Try
    End Sub

End Class
