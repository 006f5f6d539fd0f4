Imports System.Xml
Imports Microsoft.Win32

''' <summary>
''' Finds the newest pending version group in the download index and builds ClsFile entries for it;
''' Version -1 means nothing is pending, and IsSelfUpdate, GetDescription, IsMessage and
''' ValidaAggiornamento then return at once.
''' </summary>
Public Class ClsNextVersion
    Dim InfoVersione As XmlNode
    Dim Version As Long

    ''' <summary>
    ''' Stored as its number in the Esito element of each Versione record.
    ''' </summary>
    Public Enum EnumEsito
        Ok = 1
        Errore = 2
        Eseguito_da_altro_Pc = 3
    End Enum

    Public Function IsSelfUpdate() As Boolean
        If Version = -1 Then Return False
        Try
            ' With no list, ?. yields Nothing, the comparison is not True, and False is returned.
            If GetSelfUpdateFiles()?.Count > 0 Then Return True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Builds one ClsFile per matching File node; constructing them resolves paths and may create
    ''' destination folders, so even counting has that effect. Returns Nothing when no version is
    ''' pending or after showing an error.
    ''' </summary>
    Private Function GetElencoFile(ByVal XPathQuery As String, ByVal Tipo As ClsFile.TipoFile) As ArrayList
        If Version = -1 Then Return Nothing
        Try
            Dim ListaFile As New ArrayList
            Dim Files As XmlNodeList = InfoVersione.SelectNodes(XPathQuery)
            Dim IdFile As XmlNode
            For Each IdFile In Files
                Dim NewFile As New ClsFile(IdFile, Tipo, Version)
                ListaFile.Add(NewFile)
            Next
            IdFile = Nothing : Files = Nothing
            Return ListaFile
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Private Function GetClientFiles() As ArrayList
        Return GetElencoFile("descendant::ClientFiles/File", ClsFile.TipoFile.Client)
    End Function

    Private Function GetServerFiles() As ArrayList
        Dim Lista As New ArrayList
        ' Server files not yet installed come before installed ones; File nodes under a
        ' ServerFiles whose Installed is neither 0 nor 1 are left out.
        Lista.AddRange(GetElencoFile("descendant::ServerFiles[@Installed=0]/File", ClsFile.TipoFile.Server))
        Lista.AddRange(GetElencoFile("descendant::ServerFiles[@Installed=1]/File", ClsFile.TipoFile.Server))
        Return Lista
    End Function

    Private Function GetSetupFiles() As ArrayList
        Return GetElencoFile("descendant::SetupFile/File", ClsFile.TipoFile.Setup)
    End Function

    Private Function GetSelfUpdateFiles() As ArrayList
        Return GetElencoFile("descendant::SelfUpdateClient/File", ClsFile.TipoFile.SelfUpdateClient)
    End Function

    ''' <summary>
    ''' Counts by building the same four lists that GetNewFiles returns.
    ''' </summary>
    Private Function GetNumberOfFiles() As Long
        Dim TotalFiles As New ArrayList
        TotalFiles.AddRange(GetClientFiles)
        TotalFiles.AddRange(GetServerFiles)
        TotalFiles.AddRange(GetSetupFiles)
        TotalFiles.AddRange(GetSelfUpdateFiles)
        GetNumberOfFiles = TotalFiles.Count
        TotalFiles = Nothing
    End Function

    ''' <summary>
    ''' The order is client, server, setup, then self-update files.
    ''' </summary>
    Public Function GetNewFiles() As ArrayList
        Dim TotalFiles As New ArrayList
        TotalFiles.AddRange(GetClientFiles)
        TotalFiles.AddRange(GetServerFiles)
        TotalFiles.AddRange(GetSetupFiles)
        TotalFiles.AddRange(GetSelfUpdateFiles)
        Return TotalFiles
    End Function

    Public Function GetVersionNumber() As Long
        Return Version
    End Function

    Public Function GetDescription() As String
        If Version = -1 Then Return Nothing
        Try
            Return InfoVersione.SelectSingleNode("descendant::Descrizione").InnerText
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loops while the newest pending group is empty and not a message: such a group is recorded as
    ''' done by another PC, which puts its number first in InfoSetup, so the next search starts
    ''' above it. With InfoSetup at 10 and an empty group 12 last, 12 is recorded and the next
    ''' search finds nothing, leaving Version -1.
    ''' </summary>
    Sub New()
        Try
            Dim DocXml As New Xml.XmlDocument
            Version = -1
            Dim Eseguito As Boolean
            Do
                Eseguito = False
                Version = TrovaNumeroProssimaVersione()
                If Version <> -1 Then
                    DocXml.Load(InfoDownload)
                    InfoVersione = DocXml.SelectSingleNode("descendant::Gruppo[@Numero=" & Version & "]")
                    ' ValidaAggiornamento must run before Version is reset, since it does nothing
                    ' at -1.
                    If GetNumberOfFiles() = 0 And Not IsMessage() Then ValidaAggiornamento(EnumEsito.Eseguito_da_altro_Pc) : Version = -1 : Eseguito = True
                End If
            Loop While Eseguito
            If Version = -1 Then Exit Sub
            DocXml.Load(InfoDownload)
            InfoVersione = DocXml.SelectSingleNode("descendant::Gruppo[@Numero=" & Version & "]")
            DocXml = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The installed number is the Numero of the first Versione in InfoSetup, or 0 if that cannot
    ''' be read; the result is the last Gruppo in document order with a higher Numero and Stato 1,
    ''' not necessarily the highest number.
    ''' </summary>
    Private Function TrovaNumeroProssimaVersione() As Long
        Dim Nodi As XmlNodeList
        Dim FileVersion As Long
        Dim Doc As New Xml.XmlDocument
        Dim vVersione As Long = -1
        Dim LastNode As XmlNode

        Try
            Doc.Load(InfoSetup)
            FileVersion = Doc.SelectSingleNode("descendant::Versione[@Numero]").Attributes("Numero").Value
        Catch ex As Exception
            FileVersion = 0
        End Try

        Try
            Doc.Load(InfoDownload)

            Nodi = Doc.SelectNodes("descendant::Gruppo[@Numero>" & FileVersion & " and @Stato=1]")
            ' With no match, reading the node at index -1 fails and -1 is returned.
            LastNode = Nodi.Item(Nodi.Count - 1)
            vVersione = LastNode.Attributes("Numero").Value

        Catch ex As Exception
            vVersione = -1
        End Try

        Doc = Nothing
        Nodi = Nothing
        LastNode = Nothing
        Return vVersione
    End Function

    Public Function IsMessage() As Boolean
        If Version = -1 Then Return False
        Try
            ' A missing Messaggio attribute raises, shows a message box and leaves the function
            ' returning False.
            If InfoVersione.Attributes("Messaggio").Value = 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prepends a Versione record with Numero, Data, Descrizione and Esito. By default it goes to
    ''' InfoSetup, and an unreadable one is replaced by an empty Versioni root; with SalvaInfoSetup
    ''' False it goes to a fresh Temp.xml in the TargetDirEvviVel folder and InfoSetup is left
    ''' unchanged.
    ''' </summary>
    Sub ValidaAggiornamento(ByVal Esito As EnumEsito, Optional ByVal SalvaInfoSetup As Boolean = True)
        If Version = -1 Then Exit Sub
        Dim DocVersioni As New Xml.XmlDocument
        Dim Attri As XmlAttribute
        Dim EL As XmlNode
        Dim NewEl As XmlNode
        Dim PathUp As String

        If SalvaInfoSetup = False Then
            PathUp = Mb(Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\EvviVel").GetValue("TargetDirEvviVel", System.IO.Path.GetDirectoryName(Application.ExecutablePath)))
            Try
                Kill(PathUp & "Temp.xml")
            Catch ex As Exception

            End Try
            DocVersioni.AppendChild(DocVersioni.CreateElement("Versioni"))
            DocVersioni.Save(PathUp & "Temp.xml")
            DocVersioni.Load(PathUp & "Temp.xml")
        Else
            Try
                DocVersioni.Load(InfoSetup)
            Catch ex As Exception
                DocVersioni.AppendChild(DocVersioni.CreateElement("Versioni"))
                DocVersioni.Save(InfoSetup)
                DocVersioni.Load(InfoSetup)
            End Try
        End If
        Try
            NewEl = DocVersioni.CreateNode(XmlNodeType.Element, "Versione", "")
            Attri = DocVersioni.CreateAttribute("Numero")
            Attri.Value = Version
            NewEl.Attributes.Append(Attri)

            EL = DocVersioni.CreateNode(XmlNodeType.Element, "Data", "")
            EL.InnerText = Now.ToString()
            NewEl.AppendChild(EL)
            EL = DocVersioni.CreateNode(XmlNodeType.Element, "Descrizione", "")
            EL.InnerText = GetDescription()
            NewEl.AppendChild(EL)

            EL = DocVersioni.CreateNode(XmlNodeType.Element, "Esito", "")
            EL.InnerText = Esito
            NewEl.AppendChild(EL)

            ' Inserting first keeps the newest record at the top, which
            ' TrovaNumeroProssimaVersione reads as the installed version.
            DocVersioni.DocumentElement.InsertBefore(NewEl, DocVersioni.DocumentElement.FirstChild)
            If SalvaInfoSetup = False Then
                DocVersioni.Save(PathUp & "Temp.xml")
                DocVersioni = Nothing
            Else
                DocVersioni.Save(InfoSetup)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
