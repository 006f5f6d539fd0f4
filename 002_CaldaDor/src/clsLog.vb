''' <summary>
''' Log\InfoDownload.xml: the groups downloaded, newest first, each file under the container of its type, with the
''' name it has once Functions.RinominaFiles has renamed it (the layout that EvviVel's ClsNextVersion and ClsFile read).
''' Open reads it, Close writes it back.
''' </summary>
Public Class clsLog

    Private Shared ReadOnly Contenitori() As String = {"", "ClientFiles", "ServerFiles", "SetupFile", "SelfUpdateServer", "SelfUpdateClient", "Messaggio", "ServerUpdate"}

    Private Doc As Xml.XmlDocument

    Public Sub Open()
        Doc = New Xml.XmlDocument
        If IO.File.Exists(Modulo.InfoDownload) Then
            Doc.Load(Modulo.InfoDownload)
        Else
            Doc.AppendChild(Doc.CreateElement("Gruppi"))
        End If
    End Sub

    Public Sub Close()
        IO.Directory.CreateDirectory(Modulo.PathDownload & "Log")
        Doc.Save(Modulo.InfoDownload)
        Doc = Nothing
    End Sub

    ''' <summary>Records a file of group Numero (the group itself, on top, with its first file).</summary>
    Public Sub AddNew(ByVal Numero As Long, ByVal Data As Date, ByVal JobID As String, ByVal Descrizione As String, ByVal TipoFile As Integer, ByVal File As String, ByVal Registrare As String, ByVal DestinationPath As String, ByVal RelativePath As String, ByVal TargetDownload As String)
        Dim Gruppo As Xml.XmlElement = Doc.SelectSingleNode("descendant::Gruppo[@Numero=" & Numero & "]")
        If Gruppo Is Nothing Then
            Gruppo = Doc.CreateElement("Gruppo")
            Gruppo.SetAttribute("Numero", Numero)
            Gruppo.SetAttribute("Stato", "0")
            Gruppo.SetAttribute("Messaggio", "0")
            Elemento(Gruppo, "Data").InnerText = Data.ToString
            Elemento(Gruppo, "DataFine").InnerText = "--"
            Elemento(Gruppo, "Descrizione").InnerText = Descrizione
            Elemento(Gruppo, "TargetDownload").InnerText = TargetDownload
            Doc.DocumentElement.PrependChild(Gruppo)
        End If
        Dim Contenitore As Xml.XmlElement = Gruppo.Item(Contenitori(TipoFile))
        If Contenitore Is Nothing Then
            Contenitore = Elemento(Gruppo, Contenitori(TipoFile))
            If TipoFile = 2 Then Contenitore.SetAttribute("Installed", "0")
        End If
        If TipoFile = 6 Then Gruppo.SetAttribute("Messaggio", "1")
        Dim Nodo As Xml.XmlElement = Elemento(Contenitore, "File")
        Nodo.SetAttribute("JobID", JobID)
        Nodo.SetAttribute("Stato", "0")
        Nodo.SetAttribute("RelativePath", RelativePath)
        Nodo.SetAttribute("DestinationPath", DestinationPath)
        Nodo.SetAttribute("Registare", Registrare)
        Nodo.InnerText = NomeRinominato(File)
    End Sub

    Private Function Elemento(ByVal Padre As Xml.XmlNode, ByVal Nome As String) As Xml.XmlElement
        Return Padre.AppendChild(Doc.CreateElement(Nome))
    End Function

    ''' <summary>The name Functions.RinominaFiles gives the file on arrival, the one the client looks for.</summary>
    Private Function NomeRinominato(ByVal File As String) As String
        Select Case UCase(Right(File, 4))
            Case ".ZIP" : Return Replace(File, ".zip", ".rpt", , , CompareMethod.Text)
            Case ".RAR" : Return Replace(File, ".rar", ".tlb", , , CompareMethod.Text)
            Case ".CAB" : Return Replace(File, ".cab", "", , , CompareMethod.Text)
        End Select
        If UCase(File) = "SCRIPT.TXT" Then Return "Script.sql"
        Return File
    End Function

    ''' <summary>Marks the job's file arrived; the group's number once all of its files are in (the group complete), else -1.</summary>
    Public Function ValidateJob(ByVal JobID As String) As Long
        Dim Nodo As Xml.XmlElement = Doc.SelectSingleNode("descendant::File[@JobID='" & JobID & "']")
        If Nodo Is Nothing Then Return -1
        Nodo.SetAttribute("Stato", "1")
        Dim Gruppo As Xml.XmlElement = Nodo.SelectSingleNode("ancestor::Gruppo")
        If Gruppo.SelectSingleNode("descendant::File[@Stato=0]") IsNot Nothing Then Return -1
        Gruppo.SetAttribute("Stato", "1")
        Gruppo.Item("DataFine").InnerText = Now.ToString
        Return Gruppo.GetAttribute("Numero")
    End Function

    Public Sub DeleteGroupWithJob(ByVal JobID As String)
        Dim Gruppo As Xml.XmlNode = Doc.SelectSingleNode("descendant::File[@JobID='" & JobID & "']/ancestor::Gruppo")
        If Gruppo IsNot Nothing Then Gruppo.ParentNode.RemoveChild(Gruppo)
    End Sub

    ''' <summary>The highest group number in the log, 0 when it has none.</summary>
    Public Function GetLastGroupNumber() As Long
        Dim Ultimo As Long = 0
        For Each Gruppo As Xml.XmlElement In Doc.SelectNodes("descendant::Gruppo")
            If CLng(Gruppo.GetAttribute("Numero")) > Ultimo Then Ultimo = Gruppo.GetAttribute("Numero")
        Next
        Return Ultimo
    End Function

End Class
