' Stand-in for Windows' Background Intelligent Transfer Service (BITS), as 002_CaldaDor calls it through
' BITS.Manager, BITS.Job and their kin. Jobs are kept one file each in the folder BITS_JOBS_DIR (default
' <temp>/BITS), so a job that a stopped process left is still listed by the next one, as BITS's are.

Public Enum JobType
    BG_JOB_TYPE_DOWNLOAD = 0
    BG_JOB_TYPE_UPLOAD = 1
    BG_JOB_TYPE_UPLOAD_REPLY = 2
End Enum

Public Enum JobState
    BG_JOB_STATE_QUEUED = 0
    BG_JOB_STATE_CONNECTING = 1
    BG_JOB_STATE_TRANSFERRING = 2
    BG_JOB_STATE_SUSPENDED = 3
    BG_JOB_STATE_ERROR = 4
    BG_JOB_STATE_TRANSIENT_ERROR = 5
    BG_JOB_STATE_TRANSFERRED = 6
    BG_JOB_STATE_ACKNOWLEDGED = 7
    BG_JOB_STATE_CANCELLED = 8
End Enum

Public Class Manager

    ' La cartella dei job: BITS_JOBS_DIR, altrimenti <temp>/BITS
    Friend Shared Function CartellaJob() As String
        Dim dir As String = Environment.GetEnvironmentVariable("BITS_JOBS_DIR")
        If dir = "" Then dir = Path.Combine(Path.GetTempPath(), "BITS")
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' Un nuovo job di download, sospeso finché non lo si riprende
    Public Function CreateJob(ByVal displayName As String, ByVal description As String) As Job
        Return Job.Crea(displayName, description)
    End Function

    Public Function GetJob(ByVal id As Guid) As Job
        If Not File.Exists(Job.FileDi(id)) Then Return Nothing
        Return New Job(id)
    End Function

    Public Function GetListofJobs(ByVal type As JobType) As JobCollection
        Dim lista As New JobCollection
        For Each f As String In Directory.GetFiles(CartellaJob(), "*.job")
            Dim j As New Job(New Guid(Path.GetFileNameWithoutExtension(f)))
            If j.JobType = type Then lista.Aggiungi(j)
        Next
        Return lista
    End Function

End Class

Public Class JobCollection
    Inherits CollectionBase

    Friend Sub Aggiungi(ByVal j As Job)
        Me.List.Add(j)
    End Sub

End Class

Public Class JobError

    Private m_Descrizione As String

    Friend Sub New(ByVal descrizione As String)
        m_Descrizione = descrizione
    End Sub

    Public ReadOnly Property Description() As String
        Get
            Return m_Descrizione
        End Get
    End Property

End Class
