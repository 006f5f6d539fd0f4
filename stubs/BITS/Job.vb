' Stand-in for a BITS transfer job (IBackgroundCopyJob) as 002_CaldaDor uses it: its files are fetched over
' HTTP by a background thread (QUEUED, TRANSFERRING, then TRANSFERRED or ERROR), Complete moves them into
' place. The job's state lives in its file in the jobs folder, so every Job object and process with the same
' id sees the current one; the partial downloads lie beside it as <id>.<n>.part.

Public Class Job

    Private Shared Blocco As New Object
    Private Shared InCorso As New Hashtable           ' job in trasferimento in questo processo
    Private Shared Finali As New Hashtable            ' stato finale dei job chiusi da questo processo

    Private m_ID As Guid
    Private m_Ultimo As XmlElement                    ' l'ultimo stato letto, per un job non più tenuto

    Friend Sub New(ByVal id As Guid)
        m_ID = id
    End Sub

    Friend Shared Function FileDi(ByVal id As Guid) As String
        Return Path.Combine(Manager.CartellaJob(), id.ToString & ".job")
    End Function

    Private Function Parziale(ByVal n As Integer) As String
        Return Path.Combine(Manager.CartellaJob(), m_ID.ToString & "." & n & ".part")
    End Function

    Friend Shared Function Crea(ByVal nome As String, ByVal descrizione As String) As Job
        Dim doc As New XmlDocument
        Dim el As XmlElement = doc.AppendChild(doc.CreateElement("Job"))
        el.SetAttribute("DisplayName", nome)
        el.SetAttribute("Description", descrizione)
        el.SetAttribute("JobType", CInt(JobType.BG_JOB_TYPE_DOWNLOAD))
        el.SetAttribute("State", CInt(JobState.BG_JOB_STATE_SUSPENDED))
        el.SetAttribute("BytesTotal", 0)
        el.SetAttribute("BytesTransferred", 0)
        el.SetAttribute("CreationTime", Now.ToString("o"))
        el.SetAttribute("TransferCompletionTime", "")
        el.SetAttribute("Error", "")
        Dim j As New Job(Guid.NewGuid)
        SyncLock Blocco
            Salva(doc, FileDi(j.m_ID))
        End SyncLock
        Return j
    End Function

    Private Shared Sub Salva(ByVal doc As XmlDocument, ByVal nome As String)
        doc.Save(nome & ".new")
        If File.Exists(nome) Then File.Replace(nome & ".new", nome, Nothing) Else File.Move(nome & ".new", nome)
    End Sub

    ' Lo stato attuale dal file del job (riprova mentre un altro lo sta scrivendo)
    Private Function Leggi() As XmlElement
        For prova As Integer = 1 To 20
            If Not File.Exists(FileDi(m_ID)) Then Exit For
            Try
                Dim doc As New XmlDocument
                doc.Load(FileDi(m_ID))
                m_Ultimo = doc.DocumentElement
                Return m_Ultimo
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is XmlException
                Thread.Sleep(50)
            End Try
        Next
        If m_Ultimo Is Nothing Then m_Ultimo = New XmlDocument().CreateElement("Job")
        If Finali.ContainsKey(m_ID) Then m_Ultimo.SetAttribute("State", CInt(Finali(m_ID)))
        Return m_Ultimo
    End Function

    ' Cambia il file del job; False quando il job non è più tenuto
    Private Function Modifica(ByVal nome As String, ByVal valore As String) As Boolean
        SyncLock Blocco
            If Not File.Exists(FileDi(m_ID)) Then Return False
            Dim el As XmlElement = Leggi()
            el.SetAttribute(nome, valore)
            Salva(el.OwnerDocument, FileDi(m_ID))
            Return True
        End SyncLock
    End Function

    Private Function Data(ByVal nome As String) As Date
        Dim s As String = Leggi().GetAttribute(nome)
        If s = "" Then Return Date.MinValue
        Return Date.Parse(s, Nothing, Globalization.DateTimeStyles.RoundtripKind)
    End Function

    Public ReadOnly Property ID() As Guid
        Get
            Return m_ID
        End Get
    End Property

    Public Property DisplayName() As String
        Get
            Return Leggi().GetAttribute("DisplayName")
        End Get
        Set(ByVal value As String)
            Modifica("DisplayName", value)
        End Set
    End Property

    Public Property Description() As String
        Get
            Return Leggi().GetAttribute("Description")
        End Get
        Set(ByVal value As String)
            Modifica("Description", value)
        End Set
    End Property

    Public ReadOnly Property JobType() As JobType
        Get
            Return Val(Leggi().GetAttribute("JobType"))
        End Get
    End Property

    Public ReadOnly Property State() As JobState
        Get
            Return Val(Leggi().GetAttribute("State"))
        End Get
    End Property

    Public ReadOnly Property BytesTotal() As Long
        Get
            Return Val(Leggi().GetAttribute("BytesTotal"))
        End Get
    End Property

    Public ReadOnly Property BytesTransferred() As Long
        Get
            Return Val(Leggi().GetAttribute("BytesTransferred"))
        End Get
    End Property

    Public ReadOnly Property CreationTime() As Date
        Get
            Return Data("CreationTime")
        End Get
    End Property

    Public ReadOnly Property TransferCompletionTime() As Date
        Get
            Return Data("TransferCompletionTime")
        End Get
    End Property

    Public Function GetError() As JobError
        Dim errore As String = Leggi().GetAttribute("Error")
        If errore = "" Then Return Nothing
        Return New JobError(errore)
    End Function

    Public Sub AddFile(ByVal localName As String, ByVal remoteUrl As String)
        SyncLock Blocco
            Dim el As XmlElement = Leggi()
            Dim f As XmlElement = el.AppendChild(el.OwnerDocument.CreateElement("File"))
            f.SetAttribute("Local", localName)
            f.SetAttribute("Remote", remoteUrl)
            Salva(el.OwnerDocument, FileDi(m_ID))
        End SyncLock
    End Sub

    ' Fa partire il trasferimento in background
    Public Sub ResumeJob()
        ' A job with no files still ends in TRANSFERRED in this stub, because the loop in
        ' Trasferisci simply finds nothing; BITS refuses to resume an empty job with BG_E_EMPTY.
        SyncLock Blocco
            Select Case State
                Case JobState.BG_JOB_STATE_TRANSFERRED, JobState.BG_JOB_STATE_ACKNOWLEDGED, JobState.BG_JOB_STATE_CANCELLED
                    Exit Sub
            End Select
            If InCorso.ContainsKey(m_ID) Then Exit Sub
            InCorso(m_ID) = True
            Modifica("Error", "")
            Modifica("State", CInt(JobState.BG_JOB_STATE_QUEUED))
        End SyncLock
        Dim t As New Thread(AddressOf Trasferisci)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub Trasferisci()
        Dim n As Integer = 0
        Try
            Dim totale As Long = 0, fatti As Long = 0
            For Each f As XmlElement In Leggi().SelectNodes("File")
                Using risposta As WebResponse = WebRequest.Create(f.GetAttribute("Remote")).GetResponse()
                    If risposta.ContentLength > 0 Then totale += risposta.ContentLength
                    If Not Modifica("BytesTotal", totale) Then Exit Sub
                    If Not Modifica("State", CInt(JobState.BG_JOB_STATE_TRANSFERRING)) Then Exit Sub
                    ' Each resume downloads every file again from its first byte (FileMode.Create,
                    ' n from 0), unlike BITS, which continues a file from where its transfer
                    ' stopped.
                    Using sorgente As Stream = risposta.GetResponseStream(), dest As New FileStream(Parziale(n), FileMode.Create)
                        Dim buffer(65535) As Byte, letti As Integer, ultimo As Date = Now
                        Do
                            letti = sorgente.Read(buffer, 0, buffer.Length)
                            dest.Write(buffer, 0, letti)
                            fatti += letti
                            If letti = 0 OrElse (Now - ultimo).TotalSeconds >= 1 Then
                                If Not Modifica("BytesTransferred", fatti) Then Exit Sub
                                ultimo = Now
                            End If
                        Loop While letti > 0
                    End Using
                End Using
                n += 1
            Next
            SyncLock Blocco
                If Modifica("TransferCompletionTime", Now.ToString("o")) Then
                    Modifica("State", CInt(JobState.BG_JOB_STATE_TRANSFERRED))
                End If
            End SyncLock
        Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
            Dim r As HttpWebResponse = ex.Response
            Errore("HTTP " & CInt(r.StatusCode) & " " & r.StatusDescription & ": " & r.ResponseUri.ToString)
        Catch ex As Exception When Not TypeOf ex Is ThreadAbortException   ' la fine del processo lascia il job com'è
            Errore(ex.Message)
        Finally
            SyncLock Blocco
                InCorso.Remove(m_ID)
                If Not File.Exists(FileDi(m_ID)) Then File.Delete(Parziale(n))
            End SyncLock
        End Try
    End Sub

    Private Sub Errore(ByVal messaggio As String)
        SyncLock Blocco
            If Modifica("Error", messaggio) Then Modifica("State", CInt(JobState.BG_JOB_STATE_ERROR))
        End SyncLock
    End Sub

    ' Sposta i file scaricati al loro posto; il job non è più tenuto
    Public Sub Complete()
        SyncLock Blocco
            Dim n As Integer = 0
            For Each f As XmlElement In Leggi().SelectNodes("File")
                If File.Exists(Parziale(n)) Then
                    If File.Exists(f.GetAttribute("Local")) Then File.Delete(f.GetAttribute("Local"))
                    File.Move(Parziale(n), f.GetAttribute("Local"))
                End If
                n += 1
            Next
            Chiudi(JobState.BG_JOB_STATE_ACKNOWLEDGED)
        End SyncLock
    End Sub

    ' Lascia cadere il job e i suoi file parziali
    Public Sub Cancel()
        ' Cancel works here on any job, even one already completed; BITS refuses Cancel on an
        ' acknowledged or cancelled job with BG_E_INVALID_STATE.
        SyncLock Blocco
            Chiudi(JobState.BG_JOB_STATE_CANCELLED)
        End SyncLock
    End Sub

    Private Sub Chiudi(ByVal stato As JobState)
        Leggi()
        For Each parte As String In Directory.GetFiles(Manager.CartellaJob(), m_ID.ToString & ".*.part")
            File.Delete(parte)
        Next
        File.Delete(FileDi(m_ID))
        Finali(m_ID) = stato
        m_Ultimo.SetAttribute("State", CInt(stato))
    End Sub

End Class
