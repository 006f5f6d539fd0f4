Imports System.Xml
Imports Microsoft.Win32

Public Class ClsNextVersion
    Dim InfoVersione As XmlNode
    Dim Version As Long

    Public Enum EnumEsito
        Ok = 1
        Errore = 2
        Eseguito_da_altro_Pc = 3
    End Enum

    Public Function IsSelfUpdate() As Boolean
        If Version = -1 Then Return False
        Try
            If GetSelfUpdateFiles()?.Count > 0 Then Return True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return False
    End Function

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

    Private Function GetNumberOfFiles() As Long
        Dim TotalFiles As New ArrayList
        TotalFiles.AddRange(GetClientFiles)
        TotalFiles.AddRange(GetServerFiles)
        TotalFiles.AddRange(GetSetupFiles)
        TotalFiles.AddRange(GetSelfUpdateFiles)
        GetNumberOfFiles = TotalFiles.Count
        TotalFiles = Nothing
    End Function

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

    Private Function TrovaNumeroProssimaVersione() As Long
        Dim Nodi As XmlNodeList
        Dim FileVersion As Long
        Dim sV As New Xml.XmlDocument
        Dim vVersione As Long = -1
        Dim LastNode As XmlNode

        Try
            sV.Load(InfoSetup)
            FileVersion = sV.SelectSingleNode("descendant::Versione[@Numero]").Attributes("Numero").Value
        Catch ex As Exception
            FileVersion = 0
        End Try

        Try
            sV.Load(InfoDownload)

            Nodi = sV.SelectNodes("descendant::Gruppo[@Numero>" & FileVersion & " and @Stato=1]")
            LastNode = Nodi.Item(Nodi.Count - 1)
            vVersione = CLng(LastNode.Attributes("Numero").Value)

        Catch ex As Exception
            vVersione = -1
        End Try

        sV = Nothing
        Nodi = Nothing
        LastNode = Nothing
        Return vVersione
    End Function

    Public Function IsMessage() As Boolean
        If Version = -1 Then Return False
        Try
            If InfoVersione.Attributes("Messaggio").Value = 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Sub ValidaAggiornamento(ByVal Esito As EnumEsito, Optional ByVal SalvaInfoSeup As Boolean = True)
        If Version = -1 Then Exit Sub
        Dim NewXHC As New Xml.XmlDocument
        Dim Attri As XmlAttribute
        Dim EL As XmlNode
        Dim NewEl As XmlNode
        Dim PathUp As String

        If SalvaInfoSeup = False Then
            PathUp = Mb(CType(Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\EvviVel").GetValue("TargetDirEvviVel", System.IO.Path.GetDirectoryName(Application.ExecutablePath)), String))
            Try
                Kill(PathUp & "Temp.xml")
            Catch ex As Exception

            End Try
            NewXHC.AppendChild(NewXHC.CreateElement("Versioni"))
            NewXHC.Save(PathUp & "Temp.xml")
            NewXHC.Load(PathUp & "Temp.xml")
        Else
            Try
                NewXHC.Load(InfoSetup)
            Catch ex As Exception
                NewXHC.AppendChild(NewXHC.CreateElement("Versioni"))
                NewXHC.Save(InfoSetup)
                NewXHC.Load(InfoSetup)
            End Try
        End If
        Try
            NewEl = NewXHC.CreateNode(XmlNodeType.Element, "Versione", "")
            Attri = NewXHC.CreateAttribute("Numero")
            Attri.Value = Version
            NewEl.Attributes.Append(Attri)

            EL = NewXHC.CreateNode(XmlNodeType.Element, "Data", "")
            EL.InnerText = Now.ToString()
            NewEl.AppendChild(EL)
            EL = NewXHC.CreateNode(XmlNodeType.Element, "Descrizione", "")
            EL.InnerText = GetDescription()
            NewEl.AppendChild(EL)

            EL = NewXHC.CreateNode(XmlNodeType.Element, "Esito", "")
            EL.InnerText = Esito
            NewEl.AppendChild(EL)

            NewXHC.DocumentElement.InsertBefore(NewEl, NewXHC.DocumentElement.FirstChild)
            If SalvaInfoSeup = False Then
                NewXHC.Save(PathUp & "Temp.xml")
                NewXHC = Nothing
            Else
                NewXHC.Save(InfoSetup)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
