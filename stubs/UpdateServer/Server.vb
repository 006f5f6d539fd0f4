' Stand-in for the update server: its redirect service (RedirectService.asmx, namespace
' http://www.zalrivia.com/RedirectService.asmx), its SrvUpdate80 service (namespace http://www.ralbemex.com),
' both as SOAP 1.1 document/literal for 002_CaldaDor's Redirect and RalbeMex clients, and the file downloads
' (GET <anything>/<group>/<file>, i.e. UrlDownload). Start: mono UpdateServer.exe <data folder> <port>.
' The data folder holds PIva.txt (the VAT numbers allowed, one a line), one folder per published group named
' by its number with its rows in Gruppo.xml (a DataSet's XML) and its files, and UpdateLog.txt (appended).

Module Server

    Const NsRedirect As String = "http://www.zalrivia.com/RedirectService.asmx"
    Const NsUpdate As String = "http://www.ralbemex.com"
    Const NsSoap As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Dim Dati As String
    Dim Blocco As New Object

    Sub Main(ByVal args() As String)
        Dati = Path.GetFullPath(args(0))
        Dim ascolto As New HttpListener
        ascolto.Prefixes.Add("http://127.0.0.1:" & args(1) & "/")
        ascolto.Start()
        Console.WriteLine("In ascolto su http://127.0.0.1:" & args(1) & "/, dati in " & Dati)
        Do
            Dim ctx As HttpListenerContext = ascolto.GetContext()
            ThreadPool.QueueUserWorkItem(AddressOf Rispondi, ctx)
        Loop
    End Sub

    Private Sub Rispondi(ByVal stato As Object)
        Dim ctx As HttpListenerContext = stato
        Try
            Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.Url.PathAndQuery)
            If ctx.Request.HttpMethod = "POST" Then Soap(ctx) Else Scarica(ctx)
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        Finally
            ctx.Response.Close()
        End Try
    End Sub

    ' GET <qualsiasi>/<gruppo>/<file>: il file dalla cartella del gruppo
    Private Sub Scarica(ByVal ctx As HttpListenerContext)
        Dim parti() As String = ctx.Request.Url.AbsolutePath.Split("/"c)
        Dim nome As String = ""
        If parti.Length >= 3 Then nome = Path.Combine(Dati, Uri.UnescapeDataString(parti(parti.Length - 2)), Uri.UnescapeDataString(parti(parti.Length - 1)))
        If nome = "" OrElse Not File.Exists(nome) Then
            ctx.Response.StatusCode = 404
            Exit Sub
        End If
        ctx.Response.ContentType = "application/octet-stream"
        ctx.Response.ContentLength64 = New FileInfo(nome).Length
        Using f As FileStream = File.OpenRead(nome)
            f.CopyTo(ctx.Response.OutputStream)
        End Using
    End Sub

    ' Una chiamata SOAP: l'elemento nel Body dice il servizio (namespace) e l'operazione
    Private Sub Soap(ByVal ctx As HttpListenerContext)
        Dim risposta As New MemoryStream
        Dim w As XmlWriter = XmlWriter.Create(risposta, New XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False)})
        w.WriteStartElement("soap", "Envelope", NsSoap)
        w.WriteAttributeString("xmlns", "xsi", Nothing, "http://www.w3.org/2001/XMLSchema-instance")
        w.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
        w.WriteStartElement("Body", NsSoap)
        Try
            Dim richiesta As New XmlDocument
            richiesta.Load(ctx.Request.InputStream)
            Dim ns As New XmlNamespaceManager(richiesta.NameTable)
            ns.AddNamespace("soap", NsSoap)
            ' The operation is chosen by the namespace and local name of the Body's first element,
            ' and the SOAPAction header is never read; ASP.NET's .asmx services route by
            ' SOAPAction by default.
            Dim op As XmlElement = richiesta.SelectSingleNode("/soap:Envelope/soap:Body/*", ns)
            If op Is Nothing Then Throw New ApplicationException("Nessuna operazione nel Body")
            Dim nome As String = op.LocalName, sns As String = op.NamespaceURI
            Dim Parametro = Function(p As String) op.SelectSingleNode("*[local-name()='" & p & "']").InnerText
            Dim risultato As Object
            If sns = NsRedirect And nome = "RedirectTo" Then
                risultato = "http://" & ctx.Request.Url.Authority & "/SrvUpdate80.asmx"
            ElseIf sns = NsUpdate And nome = "Login" Then
                risultato = Login(Parametro("PIva"))
            ElseIf sns = NsUpdate And nome = "GetNextGroup" Then
                risultato = GetNextGroup(CLng(Parametro("NumGruppo")), XmlConvert.ToBoolean(Parametro("Test")))
            ElseIf sns = NsUpdate And nome = "GetFileOfGroup" Then
                risultato = GetFileOfGroup(CLng(Parametro("NumGruppo")))
            ElseIf sns = NsUpdate And nome = "UpdateLog" Then
                UpdateLog(CLng(Parametro("NumGruppo")), Parametro("PIva"))
                risultato = Nothing
            Else
                Throw New ApplicationException("Operazione sconosciuta: {" & sns & "}" & nome)
            End If
            w.WriteStartElement(nome & "Response", sns)
            If TypeOf risultato Is DataSet Then
                Dim radice As New XmlRootAttribute(nome & "Result") With {.Namespace = sns}
                Dim xs As New XmlSerializer(GetType(DataSet), radice)
                xs.Serialize(w, risultato)
            ElseIf TypeOf risultato Is Boolean Then
                w.WriteElementString(nome & "Result", sns, XmlConvert.ToString(CBool(risultato)))
            ElseIf risultato IsNot Nothing Then
                w.WriteElementString(nome & "Result", sns, risultato.ToString)
            End If
            w.WriteEndElement()
        Catch ex As Exception
            ctx.Response.StatusCode = 500
            w.WriteStartElement("Fault", NsSoap)
            ' Every fault here, even one for an unknown operation or a malformed request, carries
            ' soap:Server; ASP.NET's .asmx services give soap:Client for a SOAPAction they do not
            ' recognise.
            w.WriteElementString("faultcode", "", "soap:Server")
            w.WriteElementString("faultstring", "", ex.Message)
            w.WriteElementString("detail", "", "")
            w.WriteEndElement()
        End Try
        w.WriteEndElement()
        w.WriteEndElement()
        w.Flush()
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = risposta.Length
        risposta.WriteTo(ctx.Response.OutputStream)
    End Sub

    ' True solo per una partita IVA elencata in PIva.txt
    Private Function Login(ByVal PIva As String) As Boolean
        If Not File.Exists(Path.Combine(Dati, "PIva.txt")) Then Return False
        For Each riga As String In File.ReadAllLines(Path.Combine(Dati, "PIva.txt"))
            If riga.Trim <> "" AndAlso riga.Trim = PIva.Trim Then Return True
        Next
        Return False
    End Function

    ' Il gruppo pubblicato (cartella con Gruppo.xml) di numero più basso sopra NumGruppo, o -1
    Private Function GetNextGroup(ByVal NumGruppo As Long, ByVal Test As Boolean) As Long
        Dim prossimo As Long = -1
        For Each cartella As String In Directory.GetDirectories(Dati)
            Dim n As Long
            If Long.TryParse(Path.GetFileName(cartella), n) AndAlso n > NumGruppo AndAlso File.Exists(Path.Combine(cartella, "Gruppo.xml")) Then
                If prossimo = -1 OrElse n < prossimo Then prossimo = n
            End If
        Next
        Return prossimo
    End Function

    ' Le righe del gruppo (File, Descrizione, TipoFile, Registrare, DestinationPath, RelativePath); Nothing se non pubblicato
    Private Function GetFileOfGroup(ByVal NumGruppo As Long) As DataSet
        Dim nome As String = Path.Combine(Dati, NumGruppo.ToString, "Gruppo.xml")
        If Not File.Exists(nome) Then Return Nothing
        Dim ds As New DataSet
        ds.ReadXml(nome)
        Return ds
    End Function

    Private Sub UpdateLog(ByVal NumGruppo As Long, ByVal PIva As String)
        SyncLock Blocco
            File.AppendAllText(Path.Combine(Dati, "UpdateLog.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & NumGruppo & vbTab & PIva & vbLf)
        End SyncLock
    End Sub

End Module
