''' <summary>
''' The service's start and its settings: HKLM\Software\PriroRen\VelvirexServerUpdate, written by Configurazione
''' (PIVA, the customer's VAT number, at installation).
''' </summary>
Module Modulo

    Sub Main()
        ServiceProcess.ServiceBase.Run(New Servizio)
    End Sub

    Friend Function Impostazione(ByVal Nome As String) As Object
        Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\PriroRen\VelvirexServerUpdate")
            Return Key.GetValue(Nome, "")
        End Using
    End Function

    ''' <summary>The download folder, with its trailing backslash.</summary>
    Public ReadOnly Property PathDownload() As String
        Get
            Return Impostazione("DirAggiornamenti")
        End Get
    End Property

    Public ReadOnly Property InfoDownload() As String
        Get
            Return PathDownload & "Log\InfoDownload.xml"
        End Get
    End Property

    Public ReadOnly Property UrlDownload() As String
        Get
            Return Impostazione("UrlDownload")
        End Get
    End Property

    ''' <summary>The service's program folder, with a trailing backslash.</summary>
    Public ReadOnly Property AppPath() As String
        Get
            Dim Target As String = Impostazione("TargetDirVelvirexServerUpdate")
            If Right(Target, 1) <> "\" Then Target = Target & "\"
            Return Target
        End Get
    End Property

    Public Function GetPIVA() As String
        Return Impostazione("PIVA")
    End Function

    Sub ScriviRegistro(ByVal Msg As String)
        Dim d As New EventLog

        If Not EventLog.SourceExists("VelvirexServerUpdate") Then
            EventLog.CreateEventSource("VelvirexServerUpdate", "Application")
        End If
        d.Source = "VelvirexServerUpdate"
        d.WriteEntry(Msg)
    End Sub

End Module

''' <summary>The Windows service VelvirexServerUpdate: a download run at once, then every DownloadIntervalMs.</summary>
Public Class Servizio
    Inherits ServiceProcess.ServiceBase

    Private Fermo As New Threading.ManualResetEvent(False)

    Public Sub New()
        ServiceName = "VelvirexServerUpdate"
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        Dim f As New Functions
        f.InizializzaBITS()
        Dim Ciclo As New Threading.Thread(Sub()
                                              Do
                                                  f.Controlla(False)
                                              Loop Until Fermo.WaitOne(CInt(Impostazione("DownloadIntervalMs")))
                                          End Sub)
        Ciclo.IsBackground = True
        Ciclo.Start()
    End Sub

    ''' <summary>
    ''' Ends the runs; one under way ends with the process (it may be the one waiting for this stop: NET STOP after a
    ''' refused login).
    ''' </summary>
    Protected Overrides Sub OnStop()
        Fermo.Set()
    End Sub

End Class
