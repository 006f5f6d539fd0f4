''' <summary>
''' Swaps in a staged copy, EvviVelA.exe, as EvviVel.exe in a folder read from the registry, then
''' logs the result. main calls WaitClosingEvviVel before touching any file, replaces the
''' executable, and uses GetVersione to check that Temp.xml holds a version number. On success it
''' records Ok through ValidaAggiornamento; on failure it shows frmErrori and records Errore only
''' when the user chooses to ignore the update. GetNode and GetVersione both read Temp.xml from the
''' same folder, and ValidaAggiornamento copies its Versione node into InfoSetup.xml.
''' </summary>
Module Modulo

    ''' <summary>
    ''' Entry point. It waits for the old updater to exit, replaces EvviVel.exe with
    ''' EvviVelA.exe, then records the outcome. The End statement below ends the process.
    ''' </summary>
    <STAThread()> Public Sub main()

        Application.EnableVisualStyles()
        ' Uscita collects every failure below; once it is True, the success message is skipped and
        ' the error form is shown instead.
        Dim Uscita As Boolean = False
        Dim InAttesa As Boolean
        Dim Frm As New frmErrori
        Dim FrmAttendi As New frmAttendi


        Dim rkEvviVel As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\EvviVel")
        Dim TargetDir As String

        ' TargetDirEvviVel is used when it is present; a missing key or a read error falls back to
        ' this executable's folder. Mb adds the trailing backslash that the file names below rely
        ' on.
        If Not IsNothing(rkEvviVel) Then
            Try
                TargetDir = Funzioni.Mb(rkEvviVel.GetValue("TargetDirEvviVel", System.IO.Path.GetDirectoryName(Application.ExecutablePath)))
            Catch ex As Exception
                TargetDir = Funzioni.Mb(System.IO.Path.GetDirectoryName(Application.ExecutablePath))
            End Try
        Else
            TargetDir = Funzioni.Mb(System.IO.Path.GetDirectoryName(Application.ExecutablePath))
        End If

        FrmAttendi.Show()

        Try

            ' Windows keeps a running executable locked, so files are touched only once no process
            ' has EvviVel.exe loaded.
            WaitClosingEvviVel()

            Try
                ' The working exe goes only when its replacement is there.
                If System.IO.File.Exists(TargetDir & "EvviVelA.exe") Then System.IO.File.Delete(TargetDir & "EvviVel.exe")
            Catch err As Exception
                MsgBox(err.ToString)
                MsgBox(err.Message)
                Uscita = True
            End Try

            ' File.Copy does not overwrite. If the delete above failed, or EvviVelA.exe is absent,
            ' this throws and the outer Catch flags the failure.
            System.IO.File.Copy(TargetDir & "EvviVelA.exe", TargetDir & "EvviVel.exe")

            ' Checks once a second until the copied EvviVel.exe is visible, and only then removes
            ' the staged copy.
            Do
                InAttesa = False
                If System.IO.File.Exists(TargetDir & "EvviVel.exe") = False Then
                    Threading.Thread.Sleep(1000)
                    InAttesa = True
                End If
            Loop While InAttesa

            System.IO.File.Delete(TargetDir & "EvviVelA.exe")

        Catch errt As Exception
            Uscita = True
        End Try

        ' A Temp.xml without a readable version number counts as a failure, even when the files
        ' were swapped.
        If GetVersione() = -1 Then
            Uscita = True
        End If

        FrmAttendi.Close()

        If Uscita = False Then
            ValidaAggiornamento(EnumEsito.Ok)
            MsgBox("Aggiornamento completato correttamente!!!", MsgBoxStyle.Information, "ValvoLin Update")
        Else
            ' frmErrori reads Versione in its Load handler, so the number must be set before
            ' ShowDialog.
            Frm.Versione = GetVersione()
            Frm.ShowDialog()
            ' Valida is True only when the user confirmed Ignora. Choosing Ripeti or closing the
            ' form writes nothing to InfoSetup.xml.
            If Frm.Valida Then
                ValidaAggiornamento(EnumEsito.Errore)
            End If
        End If

        End

    End Sub

    ''' <summary>
    ''' The outcome goes into InfoSetup.xml in the folder from the ValvoLin Percorsi key, which is
    ''' not the key main uses for the executables.
    ''' </summary>
    Private Sub ValidaAggiornamento(ByVal Esito As EnumEsito)

        Dim Versione As Long = GetVersione()
        If Versione = -1 Then Return
        Dim rkPercorsi As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ValvoLin\Percorsi")
        Dim TargetDir As String = Funzioni.Mb(rkPercorsi.GetValue("TargetDir", ""))
        Dim Dirfile As String = TargetDir & "InfoSetup.xml"
        Dim Xd As New System.Xml.XmlDocument

        Try
            Xd.Load(Dirfile)
        Catch ex As Exception
            ' A missing or unreadable InfoSetup.xml is overwritten with one that has an empty
            ' Versioni root.
            Xd.AppendChild(Xd.CreateElement("Versioni"))
            Xd.Save(Dirfile)
            Xd.Load(Dirfile)
        End Try

        Try

            Dim NodoVersione As System.Xml.XmlNode = GetNode()
            If Not NodoVersione Is Nothing Then
                ' The enum converts to its number, so Ok is stored as "1" and Errore as "2".
                NodoVersione.SelectSingleNode("descendant::Esito").InnerText = Esito
            End If

            ' ImportNode copies the node out of Temp.xml's document so it can join Xd. Inserting
            ' it before FirstChild keeps the latest outcome at the top.
            NodoVersione = Xd.ImportNode(NodoVersione, True)
            Xd.DocumentElement.InsertBefore(NodoVersione, Xd.DocumentElement.FirstChild)

            ' Any failure here is swallowed, so InfoSetup.xml keeps whatever was last saved.
            Xd.Save(Dirfile)

        Catch ex As Exception
        End Try

    End Sub

    Private Function GetNode() As System.Xml.XmlNode

        Dim Xml As New System.Xml.XmlDocument
        Try
            ' Registry.GetValue yields Nothing when the key or value is missing, and If() then
            ' falls back to this executable's folder.
            Dim TargetDir As String = Funzioni.Mb(If(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\EvviVel", "TargetDirEvviVel", Nothing), System.IO.Path.GetDirectoryName(Application.ExecutablePath)))
            Xml.Load(TargetDir & "Temp.xml")
            ' Returns the first Versione element anywhere in Temp.xml. It gives Nothing when the
            ' file fails to load or has no such element.
            Return Xml.SelectSingleNode("descendant::Versione")
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Private Function GetVersione() As Long

        Dim Xml As New System.Xml.XmlDocument
        Dim Versione As Long

        Try
            Dim TargetDir As String = Funzioni.Mb(If(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\EvviVel", "TargetDirEvviVel", Nothing), System.IO.Path.GetDirectoryName(Application.ExecutablePath)))
            Xml.Load(TargetDir & "Temp.xml")
            ' Numero is converted to Long, so <Versione Numero="42"> gives 42. A missing file,
            ' node or attribute, or a non-numeric value, lands in the Catch and yields -1.
            Versione = Xml.SelectSingleNode("descendant::Versione").Attributes("Numero").Value
        Catch ex As Exception
            Return -1
        End Try

        Return Versione

    End Function

    Private Sub WaitClosingEvviVel()

        Dim c As Boolean
        Do
            c = False
            ' A single match sets c, and the whole process list is scanned again until no match
            ' remains.
            For Each p As Process In Process.GetProcesses
                Try
                    ' MainModule throws for processes this one cannot inspect, and the empty Catch
                    ' skips them. Upper-casing both sides makes the name match ignore case.
                    If p.MainModule.ModuleName.ToUpper = "EvviVel.exe".ToUpper Then
                        Threading.Thread.Sleep(10)
                        c = True
                    End If
                Catch ex As Exception
                End Try
            Next
        Loop While c

    End Sub

End Module
