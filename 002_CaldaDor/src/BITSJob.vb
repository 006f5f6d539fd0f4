''' <summary>A transfer job as the service follows it: its state as last read from the BITS manager.</summary>
Public Class BITSJob

    Private m_Manager As BITS.Manager

    Public Property JobID As Guid
    Public Property JobVersione As String
    ''' <summary>The part transferred, from 0 to 1.</summary>
    Public Property JobProgress As Double
    Public Property JobStatus As BITS.JobState
    Public Property JobDateStarted As Date
    Public Property JobCompleted As Date
    Public Property JobTarget As String

    Public Sub New(ByVal Manager As BITS.Manager, ByVal ID As Guid)
        m_Manager = Manager
        JobID = ID
    End Sub

    ''' <summary>Reads the job from the manager; a job no longer kept (or the null id) leaves the values as they are.</summary>
    Public Sub Refresh()
        Dim Job As BITS.Job = m_Manager.GetJob(JobID)
        If Job Is Nothing Then Exit Sub
        JobStatus = Job.State
        JobDateStarted = Job.CreationTime
        If Job.BytesTotal > 0 Then JobProgress = Job.BytesTransferred / Job.BytesTotal
        If Job.State = BITS.JobState.BG_JOB_STATE_TRANSFERRED Then JobCompleted = Job.TransferCompletionTime
    End Sub

End Class
