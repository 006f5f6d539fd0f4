''' <summary>
''' The update server's web service, at the address that the redirect service (setting UrlSrvUpdate) answers.
''' </summary>
Public Class clsWeb

    ''' <summary>
    ''' The proxy is built anew for each call, so every public method below makes two web requests.
    ''' The redirect service at setting UrlSrvUpdate is asked for the address first, and a changed
    ''' setting counts from the next call.
    ''' </summary>
    Private Function Servizio() As RalbeMex.SrvUpdate80
        Dim Redirect As New Redirect.RedirectService
        Redirect.Url = Modulo.Impostazione("UrlSrvUpdate")
        Dim Srv As New RalbeMex.SrvUpdate80
        Srv.Url = Redirect.RedirectTo()
        Return Srv
    End Function

    Public Function Login(ByVal PIva As String) As Boolean
        Return Servizio.Login(PIva)
    End Function

    Public Function GetNextGroup(ByVal NumGruppo As Long, ByVal Test As Boolean) As Long
        Return Servizio.GetNextGroup(NumGruppo, Test)
    End Function

    Public Function GetFileOfGroup(ByVal NumGruppo As Long) As DataSet
        Return Servizio.GetFileOfGroup(NumGruppo)
    End Function

    Public Sub UpdateLog(ByVal NumGruppo As Long, ByVal PIva As String)
        Servizio.UpdateLog(NumGruppo, PIva)
    End Sub

End Class
