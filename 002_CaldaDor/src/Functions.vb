Imports System.Web
Imports CaldaDor.My

Public Class Functions

    Public WebService As New clsWeb

    Private Shared WM_QUERYENDSESSION As Integer = 17
    Public Const SC_ICONIZE As Integer = &HF020
    Public Const WM_SYSCOMMAND As Integer = &H112

    Dim SpegniPC As Boolean = False

    ''' <summary>
    ''' Manager used both to create download jobs in Controlla and to look them up by ID in
    ''' RefreshJobsTick.
    ''' </summary>
    Private m_BITS As BITS.Manager = New BITS.Manager
    ''' <summary>
    ''' Jobs still being watched; Controlla adds each new download here and RefreshJobsTick removes
    ''' each one once it is transferred or has failed.
    ''' </summary>
    Private m_Jobs As New BITSJobCollection

    Sub New()

    End Sub

    ''' <summary>
    ''' Recreates the manager only if it is Nothing, then clears leftover downloads; call this
    ''' before Controlla so that stale jobs and their log groups are gone.
    ''' </summary>
    Public Sub InizializzaBITS()

        If m_BITS Is Nothing Then m_BITS = New BITS.Manager

        LoadJobsCollection(m_BITS)

    End Sub

    Private Sub LoadJobsCollection(ByVal Mgr As BITS.Manager)

        ' The watch list is reset before the system's job list is scanned.
        m_Jobs = New BITSJobCollection

        Dim log As New clsLog

        'Carica la lista dei job
        Dim DownloadJobs As BITS.JobCollection = Mgr.GetListofJobs(BITS.JobType.BG_JOB_TYPE_DOWNLOAD)

        'Annulla i job già presenti nel computer
        For Each Job As BITS.Job In DownloadJobs
            ' Only jobs with the prefix that Controlla gives its own downloads are touched; other
            ' download jobs on the machine are left alone.
            If Job.DisplayName.StartsWith("ValvoLin_") Then
                log.Open()
                ' The log group tied to this job ID is dropped before the job itself is cancelled.
                log.DeleteGroupWithJob(Job.ID.ToString)
                log.Close()
                Job.Cancel()
            End If
        Next

        For Each BJob As BITSJob In m_Jobs
            BJob.Refresh()
        Next BJob

    End Sub

    ''' <summary>
    ''' Rebuilds watch entries from the InfoDownload XML: each File with Stato=1 under a Gruppo
    ''' becomes a finished BITSJob with an empty ID, appended in document order.
    ''' </summary>
    Private Sub LeggiJobInLog(ByVal mgr As BITS.Manager)

        Dim ndoc As New Xml.XmlDocument
        Dim nFile As Xml.XmlNode
        Dim nFiles As Xml.XmlNodeList
        Dim nNode As Xml.XmlNode
        Dim nNodes As Xml.XmlNodeList

        Try
            ndoc.Load(Modulo.InfoDownload)

            nNodes = ndoc.SelectNodes("descendant::Gruppo")
            For Each nNode In nNodes

                nFiles = nNode.SelectNodes("descendant::File[@Stato=1]")
                For Each nFile In nFiles

                    Dim newJob As New BITSJob(mgr, Guid.Empty)
                    newJob.JobVersione = nNode.Attributes("Numero").InnerText
                    newJob.JobProgress = 1
                    newJob.JobStatus = BITS.JobState.BG_JOB_STATE_TRANSFERRED
                    newJob.JobDateStarted = nNode.SelectSingleNode("descendant::Data").InnerText
                    ' "--" in DataFine marks a group with no end date, so JobCompleted stays
                    ' unset.
                    If nNode.SelectSingleNode("descendant::DataFine").InnerText <> "--" Then newJob.JobCompleted = nNode.SelectSingleNode("descendant::DataFine").InnerText
                    ' The group's TargetDownload text is joined directly to the file name, so
                    ' "C:\dl\" and "a.rpt" give "C:\dl\a.rpt".
                    newJob.JobTarget = nNode.SelectSingleNode("descendant::TargetDownload").InnerText & nFile.InnerText

                    m_Jobs.Append(newJob)

                Next

            Next
        Catch ex As Exception
            ' A missing file or a missing child node, whose InnerText then fails, ends the scan
            ' here; jobs already appended stay in m_Jobs.
            Modulo.ScriviRegistro(ex.Message & vbCrLf & ex.ToString & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Polls the watched jobs every 1.5 seconds and blocks the caller until a transferred job
    ''' validates to a group or the watch list is empty; done means keep polling.
    ''' </summary>
    Private Sub RefreshJobsTick()
        Dim done As Boolean

        Dim log As New clsLog

        done = True
        While done

            'Aggiorna lo Status dei jobs
            For Each bjob As BITSJob In m_Jobs
                bjob.Refresh()

                'Se il Job ha finito...
                Select Case bjob.JobStatus
                    Case BITS.JobState.BG_JOB_STATE_TRANSFERRED
                        Try
                            Dim job As BITS.Job = m_BITS.GetJob(bjob.JobID)
                            If Not job Is Nothing Then
                                job.Complete()
                                ' Removing while the For Each runs makes the wrapped enumerator
                                ' fail on its next step; the typed MoveNext turns that into False,
                                ' so this pass ends and the next While pass starts over.
                                m_Jobs.Remove(bjob)
                                log.Open()
                                ' -1 means the job ID matched nothing to process; any other number
                                ' is treated as the group and passed as text to the steps below.
                                Dim nx As Long = log.ValidateJob(job.ID.ToString)
                                log.Close()
                                If nx <> -1 Then
                                    ' Order matters: files are renamed before the web service is
                                    ' told and before the update checks run. ControllaAutoUpdate
                                    ' may end the process, and then ControllaAggServer never runs.
                                    RinominaFiles(nx)
                                    WebService.UpdateLog(nx, Modulo.GetPIVA())
                                    ControllaAutoUpdate(nx)
                                    ControllaAggServer(nx)
                                    ' One completed group is enough to stop polling after this
                                    ' pass, even if other jobs are still listed.
                                    done = False
                                End If
                            End If
                        Catch ex As Exception
                            Modulo.ScriviRegistro(ex.Message & vbCrLf & ex.ToString & ex.StackTrace)
                        End Try
                    ' A failed job is logged and dropped from the watch list; it is not cancelled
                    ' here.
                    Case BITS.JobState.BG_JOB_STATE_ERROR
                        Try
                            Dim job As BITS.Job = m_BITS.GetJob(bjob.JobID)
                            Modulo.ScriviRegistro("Errore in trasferimento job: " & job.GetError.Description)
                            job = Nothing
                            m_Jobs.Remove(bjob)
                        Catch ex As Exception
                            Modulo.ScriviRegistro(ex.Message & vbCrLf & ex.ToString & ex.StackTrace)
                        End Try
                End Select
            Next

            'Se non c'è niente da scaricare esce
            If m_Jobs.Count = 0 Then done = False

            ' The pause runs after every pass, including the last one.
            System.Threading.Thread.Sleep(1500)
        End While

    End Sub

    ''' <summary>
    ''' When the group ships a self-update, the updater is launched hidden and End stops this whole
    ''' process at once, skipping any work left in the callers.
    ''' </summary>
    Private Sub ControllaAutoUpdate(ByVal Gruppo As String)
        If ServerAutoUpdateFile(Gruppo) = True Then
            Shell(Modulo.AppPath & "SelfServerUpdate.exe", AppWinStyle.Hide)
            End
        End If
    End Sub

    Private Function ServerAutoUpdateFile(ByVal Gruppo As String) As Boolean

        Dim nDoc As New Xml.XmlDocument
        Dim nNode As Xml.XmlNode

        Try
            nDoc.Load(Modulo.InfoDownload)

            ' The group number goes into the XPath literal as it is, so a single quote in it would
            ' break the query.
            nNode = nDoc.SelectSingleNode("descendant::Gruppo[@Numero='" & Gruppo & "']")
            If Not nNode Is Nothing Then
                nNode = nNode.SelectSingleNode("descendant::SelfUpdateServer")
                If Not nNode Is Nothing Then
                    Try
                        ' File.Copy below does not overwrite, so the old copy is removed first;
                        ' failures here are ignored, and a leftover file would then make Copy
                        ' throw.
                        IO.File.Delete(Modulo.AppPath & "VelvirexServerUpdateA.exe")
                    Catch ex As Exception

                    End Try
                    IO.File.Copy(Modulo.PathDownload & Gruppo & "\" & nNode.InnerText, Modulo.AppPath & "VelvirexServerUpdateA.exe")
                    Return True
                End If
            End If
        Catch ex As Exception
            Modulo.ScriviRegistro(ex.Message & vbCrLf & ex.ToString & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Runs the group's ServerUpdate program from its download folder, hidden, and waits with no
    ''' timeout (-1) until it exits.
    ''' </summary>
    Private Sub ControllaAggServer(ByVal Gruppo As String)

        Dim nDoc As New Xml.XmlDocument

        Try
            nDoc.Load(Modulo.InfoDownload)
            Dim nNode As Xml.XmlNode = nDoc.SelectSingleNode("descendant::Gruppo[@Numero='" & Gruppo & "']")

            If Not nNode Is Nothing Then
                nNode = nNode.SelectSingleNode("descendant::ServerUpdate")
                If Not nNode Is Nothing Then
                    Shell(Modulo.PathDownload & Gruppo & "\" & nNode.InnerText, AppWinStyle.Hide, True, -1)
                End If
            End If
        Catch ex As Exception
            Modulo.ScriviRegistro(ex.Message & vbCrLf & ex.ToString & ex.StackTrace)
        End Try

        nDoc = Nothing

    End Sub

    ''' <summary>
    ''' Walks the group folder with Dir and renames each file by copying and then deleting it: .zip
    ''' becomes .rpt, .rar becomes .tlb, .cab loses its extension, and Script.txt becomes
    ''' Script.sql.
    ''' </summary>
    Private Function RinominaFiles(ByVal Gruppo As String) As Boolean

        Try
            Dim sfile As String

            sfile = Dir(Modulo.PathDownload & Gruppo & "\*.*")
            Do While sfile <> ""
                ' The extension tests and Replace ignore case, so Data.ZIP becomes Data.rpt; a
                ' name shorter than four characters makes Substring throw, and the Catch ends the
                ' scan.
                If UCase(sfile.Substring(sfile.Length - 4)) = ".ZIP" Then
                    IO.File.Copy(Modulo.PathDownload & Gruppo & "\" & sfile, Modulo.PathDownload & Gruppo & "\" & Replace(sfile, ".zip", ".rpt", , , CompareMethod.Text))
                    IO.File.Delete(Modulo.PathDownload & Gruppo & "\" & sfile)
                End If
                If UCase(sfile.Substring(sfile.Length - 4)) = ".RAR" Then
                    IO.File.Copy(Modulo.PathDownload & Gruppo & "\" & sfile, Modulo.PathDownload & Gruppo & "\" & Replace(sfile, ".rar", ".tlb", , , CompareMethod.Text))
                    IO.File.Delete(Modulo.PathDownload & Gruppo & "\" & sfile)
                End If
                If UCase(sfile.Substring(sfile.Length - 4)) = ".CAB" Then
                    ' setup.exe.cab becomes setup.exe.
                    IO.File.Copy(Modulo.PathDownload & Gruppo & "\" & sfile, Modulo.PathDownload & Gruppo & "\" & Replace(sfile, ".cab", "", , , CompareMethod.Text))
                    IO.File.Delete(Modulo.PathDownload & Gruppo & "\" & sfile)
                End If
                If UCase(sfile) = "SCRIPT.TXT" Then
                    IO.File.Copy(Modulo.PathDownload & Gruppo & "\" & sfile, Modulo.PathDownload & Gruppo & "\Script.sql")
                    IO.File.Delete(Modulo.PathDownload & Gruppo & "\" & sfile)
                End If
                sfile = Dir()
            Loop
        Catch ex As Exception
            Modulo.ScriviRegistro(ex.Message & vbCrLf & ex.ToString & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Main download cycle: logs in, then keeps asking the web service for the group after the last
    ''' logged one. It starts one BITS download per file and waits in RefreshJobsTick before asking
    ''' again, until -1 comes back.
    ''' </summary>
    Public Sub Controlla(ByVal FaiMsg As Boolean)

        Dim log As New clsLog

        Try

            'Effettua il login con la partita IVA
            If WebService.Login(Modulo.GetPIVA) = False Then

                'Spegne il servizio
                Shell("NET STOP VelvirexServerUpdate", AppWinStyle.Hide, True, -1)

                ' A failed login stops the Windows service by name and ends the cycle without
                ' downloading.
                Exit Sub
            End If

            Dim ngrp As Long
            Dim ds As DataSet
            Do
                'legge il numero del gruppo da scaricare
                log.Open()
                ' The log is open only around each call, and the next group is asked for relative
                ' to the last one recorded.
                ngrp = WebService.GetNextGroup(log.GetLastGroupNumber, False)
                log.Close()

                If ngrp <> -1 Then
                    ds = WebService.GetFileOfGroup(ngrp)

                    If Not ds Is Nothing Then
                        'Per ogni file del gruppo fa partire un job BITS
                        For Each row As Data.DataRow In ds.Tables(0).Rows
                            Dim job As BITS.Job

                            'Crea la cartella temp se non esiste
                            If Not IO.Directory.Exists(Modulo.PathDownload & ngrp.ToString) Then
                                IO.Directory.CreateDirectory(Modulo.PathDownload & ngrp.ToString)
                            End If

                            'Crea un nuovo job
                            job = m_BITS.CreateJob("ValvoLin_" & row("File"), ngrp)
                            ' The local target is PathDownload\group\file; the remote URL is
                            ' UrlDownload/group/file with its path URL-encoded, so a space becomes
                            ' %20.
                            job.AddFile(Modulo.PathDownload & ngrp.ToString & "\" & row("File"), HttpUtility.UrlPathEncode(Modulo.UrlDownload & ngrp.ToString & "/" & row("File")))
                            job.ResumeJob()

                            'aggiunge il job alla collection da controllare
                            Dim nj As New BITSJob(m_BITS, job.ID)
                            nj.Refresh()
                            nj.JobVersione = ngrp.ToString
                            ' Add inserts at the front of the watch list.
                            m_Jobs.Add(nj)

                            'Inserisce il nuovo download nel log
                            log.Open()
                            ' The log row is keyed by the job ID, which ValidateJob and
                            ' DeleteGroupWithJob look up later.
                            log.AddNew(ngrp, Now, job.ID.ToString, row("Descrizione"), row("TipoFile"), row("File"), row("Registrare").ToString, row("DestinationPath").ToString, row("RelativePath").ToString, Modulo.PathDownload & ngrp.ToString & "\")
                            log.Close()
                        Next

                        'Verifica che i download siano terminati
                        RefreshJobsTick()

                    End If
                End If
            Loop Until ngrp = -1

        Catch ex As Exception
            Modulo.ScriviRegistro(ex.Message & vbCrLf & ex.ToString & ex.StackTrace)
        End Try

        log = Nothing

    End Sub

End Class
