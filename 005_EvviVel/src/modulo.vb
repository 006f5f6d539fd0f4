''' <summary>
''' Shared state: folder paths filled at startup, the stop flag set by the error form, and the
''' update's error messages.
''' </summary>
Module Modulo

    Public InfoDownload As String
    Public InfoSetup As String
    Public PathDownload As String
    Public PathValvoLin As String
    Public PathSystem As String
    Public PathReport As String
    Public PathEvviVel As String
    Public ChiudiTutto As Boolean
    Public Errori As New ArrayList

End Module
