' Calls a remote SOAP service over HTTP through SrvUpdate80, which exposes six operations:
' GetFileOfGroup, GetNextGroup, UpdateLog, Login, Prova_ODBC and Prova_Mia. Each operation comes
' in three styles: a blocking call, a Begin/End pair and an event-based Async call. All three
' styles hand the operation name and an object array of arguments to the base class's Invoke,
' BeginInvoke or InvokeAsync, and the name selects the attributed method whose SOAP action and
' namespaces shape the message. Event-based calls finish through a per-operation cached
' SendOrPostCallback, which wraps the raw results in a typed EventArgs class declared below and
' raises the matching Completed event. The Url and UseDefaultCredentials properties share one
' flag, so default credentials switched on for a local endpoint are dropped when the URL moves
' elsewhere, unless the caller set them directly.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RalbeMex
    
    ''' <summary>
    ''' One instance holds the endpoint, the credentials and any pending event-based calls, so it
    ''' can serve many calls in any of the three styles.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SrvUpdate80Soap", [Namespace]:="http://www.ralbemex.com")>  _
    Public Class SrvUpdate80
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' These are the completion callbacks, one per operation. Each is created on the first
        ''' Async call for its operation and reused afterwards, so later calls do not allocate a new
        ''' delegate.
        ''' </summary>
        Private GetFileOfGroupOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetNextGroupOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateLogOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LoginOperationCompleted As System.Threading.SendOrPostCallback
        
        Private Prova_ODBCOperationCompleted As System.Threading.SendOrPostCallback
        
        Private Prova_MiaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes True once the caller assigns UseDefaultCredentials, or when the constructor's
        ''' URL is not local. While it is False, the Url setter may switch default credentials back
        ''' off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowed Url setter while MyBase.Url is still
            ' Nothing. The setter's first local check therefore returns False, and no credentials
            ' change here.
            Me.Url = "http://203.0.113.10/srvupdate80.asmx"
            ' Default credentials are switched on only for a localhost endpoint on port 1024 or
            ' higher. The flag is then reset to False because the shadowed UseDefaultCredentials
            ' setter just set it True. With the fixed URL above the Else branch runs, the flag
            ' stays True, and the Url setter never clears credentials for this instance.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base Url, so this bookkeeping runs only when the property is reached
        ''' through a SrvUpdate80-typed reference. Assigning through a base-class reference skips
        ''' it.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Clears default credentials only when moving from a local endpoint to a non-local
                ' one and the caller never set them. Example: the current URL is localhost port
                ' 8080, the flag is False and the new value names a remote host on port 80; all
                ' three tests hold, so credentials are cleared before the URL changes. A
                ' non-absolute value makes New Uri throw before the URL is stored.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Every assignment marks credentials as chosen by the caller, even one that repeats the
        ''' current value, so later Url changes leave them alone.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event GetFileOfGroupCompleted As GetFileOfGroupCompletedEventHandler
        
        Public Event GetNextGroupCompleted As GetNextGroupCompletedEventHandler
        
        Public Event UpdateLogCompleted As UpdateLogCompletedEventHandler
        
        Public Event LoginCompleted As LoginCompletedEventHandler
        
        Public Event Prova_ODBCCompleted As Prova_ODBCCompletedEventHandler
        
        Public Event Prova_MiaCompleted As Prova_MiaCompletedEventHandler
        
        ''' <summary>
        ''' Invoke finds this method by the name given and builds a wrapped, literal SOAP request
        ''' from the argument array in parameter order. It returns the response values, and element
        ''' 0 holds the DataSet.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.ralbemex.com/GetFileOfGroup", RequestNamespace:="http://www.ralbemex.com", ResponseNamespace:="http://www.ralbemex.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFileOfGroup(ByVal NumGruppo As Long) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetFileOfGroup", New Object() {NumGruppo})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The IAsyncResult returned here must be passed to EndGetFileOfGroup. That method waits
        ''' for the response and rethrows any SOAP or transport error raised by the call.
        ''' </summary>
        Public Function BeginGetFileOfGroup(ByVal NumGruppo As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetFileOfGroup", New Object() {NumGruppo}, callback, asyncState)
        End Function
        
        Public Function EndGetFileOfGroup(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetFileOfGroupAsync(ByVal NumGruppo As Long)
            Me.GetFileOfGroupAsync(NumGruppo, Nothing)
        End Sub
        
        ''' <summary>
        ''' The callback is created once and cached, and InvokeAsync returns at once. The callback
        ''' later runs with an InvokeCompletedEventArgs describing the outcome, and userState is the
        ''' handle CancelAsync uses to find this call.
        ''' </summary>
        Public Overloads Sub GetFileOfGroupAsync(ByVal NumGruppo As Long, ByVal userState As Object)
            If (Me.GetFileOfGroupOperationCompleted Is Nothing) Then
                Me.GetFileOfGroupOperationCompleted = AddressOf Me.OnGetFileOfGroupOperationCompleted
            End If
            Me.InvokeAsync("GetFileOfGroup", New Object() {NumGruppo}, Me.GetFileOfGroupOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetFileOfGroupOperationCompleted(ByVal arg As Object)
            ' GetFileOfGroupCompletedEvent is the event's backing delegate. Typed args are built
            ' only when at least one handler is attached, so with no subscribers the result and
            ' any error are dropped without notice.
            If (Not (Me.GetFileOfGroupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetFileOfGroupCompleted(Me, New GetFileOfGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends NumGruppo and Test in that order, and converts element 0 of the response to Long.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.ralbemex.com/GetNextGroup", RequestNamespace:="http://www.ralbemex.com", ResponseNamespace:="http://www.ralbemex.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetNextGroup(ByVal NumGruppo As Long, ByVal Test As Boolean) As Long
            Dim results() As Object = Me.Invoke("GetNextGroup", New Object() {NumGruppo, Test})
            Return CType(results(0),Long)
        End Function
        
        Public Function BeginGetNextGroup(ByVal NumGruppo As Long, ByVal Test As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetNextGroup", New Object() {NumGruppo, Test}, callback, asyncState)
        End Function
        
        Public Function EndGetNextGroup(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub GetNextGroupAsync(ByVal NumGruppo As Long, ByVal Test As Boolean)
            Me.GetNextGroupAsync(NumGruppo, Test, Nothing)
        End Sub
        
        Public Overloads Sub GetNextGroupAsync(ByVal NumGruppo As Long, ByVal Test As Boolean, ByVal userState As Object)
            ' Works the same way as GetFileOfGroupAsync, caching the GetNextGroup callback on
            ' first use.
            If (Me.GetNextGroupOperationCompleted Is Nothing) Then
                Me.GetNextGroupOperationCompleted = AddressOf Me.OnGetNextGroupOperationCompleted
            End If
            Me.InvokeAsync("GetNextGroup", New Object() {NumGruppo, Test}, Me.GetNextGroupOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetNextGroupOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetNextGroupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetNextGroupCompleted(Me, New GetNextGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' UpdateLog returns nothing, so the response array is ignored; a SOAP fault still surfaces
        ''' as an exception from Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.ralbemex.com/UpdateLog", RequestNamespace:="http://www.ralbemex.com", ResponseNamespace:="http://www.ralbemex.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UpdateLog(ByVal NumGruppo As Long, ByVal PIva As String)
            Me.Invoke("UpdateLog", New Object() {NumGruppo, PIva})
        End Sub
        
        Public Function BeginUpdateLog(ByVal NumGruppo As Long, ByVal PIva As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UpdateLog", New Object() {NumGruppo, PIva}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The End call exists only to wait for completion and rethrow any error, since there is no
        ''' value to return.
        ''' </summary>
        Public Sub EndUpdateLog(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub UpdateLogAsync(ByVal NumGruppo As Long, ByVal PIva As String)
            Me.UpdateLogAsync(NumGruppo, PIva, Nothing)
        End Sub
        
        Public Overloads Sub UpdateLogAsync(ByVal NumGruppo As Long, ByVal PIva As String, ByVal userState As Object)
            If (Me.UpdateLogOperationCompleted Is Nothing) Then
                Me.UpdateLogOperationCompleted = AddressOf Me.OnUpdateLogOperationCompleted
            End If
            Me.InvokeAsync("UpdateLog", New Object() {NumGruppo, PIva}, Me.UpdateLogOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateLogOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateLogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises plain AsyncCompletedEventArgs because there is no result to carry, so
                ' handlers see only Error, Cancelled and UserState.
                RaiseEvent UpdateLogCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.ralbemex.com/Login", RequestNamespace:="http://www.ralbemex.com", ResponseNamespace:="http://www.ralbemex.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Login(ByVal PIva As String) As Boolean
            Dim results() As Object = Me.Invoke("Login", New Object() {PIva})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginLogin(ByVal PIva As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Login", New Object() {PIva}, callback, asyncState)
        End Function
        
        Public Function EndLogin(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub LoginAsync(ByVal PIva As String)
            Me.LoginAsync(PIva, Nothing)
        End Sub
        
        Public Overloads Sub LoginAsync(ByVal PIva As String, ByVal userState As Object)
            If (Me.LoginOperationCompleted Is Nothing) Then
                Me.LoginOperationCompleted = AddressOf Me.OnLoginOperationCompleted
            End If
            Me.InvokeAsync("Login", New Object() {PIva}, Me.LoginOperationCompleted, userState)
        End Sub
        
        Private Sub OnLoginOperationCompleted(ByVal arg As Object)
            If (Not (Me.LoginCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LoginCompleted(Me, New LoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.ralbemex.com/Prova_ODBC", RequestNamespace:="http://www.ralbemex.com", ResponseNamespace:="http://www.ralbemex.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Prova_ODBC() As System.Data.DataSet
            ' New Object(-1) {} has upper bound -1, which means zero elements, so the request
            ' carries no parameters.
            Dim results() As Object = Me.Invoke("Prova_ODBC", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginProva_ODBC(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Prova_ODBC", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndProva_ODBC(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub Prova_ODBCAsync()
            Me.Prova_ODBCAsync(Nothing)
        End Sub
        
        Public Overloads Sub Prova_ODBCAsync(ByVal userState As Object)
            If (Me.Prova_ODBCOperationCompleted Is Nothing) Then
                Me.Prova_ODBCOperationCompleted = AddressOf Me.OnProva_ODBCOperationCompleted
            End If
            Me.InvokeAsync("Prova_ODBC", New Object(-1) {}, Me.Prova_ODBCOperationCompleted, userState)
        End Sub
        
        Private Sub OnProva_ODBCOperationCompleted(ByVal arg As Object)
            If (Not (Me.Prova_ODBCCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Prova_ODBCCompleted(Me, New Prova_ODBCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.ralbemex.com/Prova_Mia", RequestNamespace:="http://www.ralbemex.com", ResponseNamespace:="http://www.ralbemex.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub Prova_Mia()
            ' Takes and returns nothing, so only a fault or transport error gives the caller any
            ' feedback.
            Me.Invoke("Prova_Mia", New Object(-1) {})
        End Sub
        
        Public Function BeginProva_Mia(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Prova_Mia", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Sub EndProva_Mia(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub Prova_MiaAsync()
            Me.Prova_MiaAsync(Nothing)
        End Sub
        
        Public Overloads Sub Prova_MiaAsync(ByVal userState As Object)
            If (Me.Prova_MiaOperationCompleted Is Nothing) Then
                Me.Prova_MiaOperationCompleted = AddressOf Me.OnProva_MiaOperationCompleted
            End If
            Me.InvokeAsync("Prova_Mia", New Object(-1) {}, Me.Prova_MiaOperationCompleted, userState)
        End Sub
        
        Private Sub OnProva_MiaOperationCompleted(ByVal arg As Object)
            If (Not (Me.Prova_MiaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Like UpdateLog, this completion carries no result and uses the base event args.
                RaiseEvent Prova_MiaCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels a pending event-based call that was started with the same userState object, and
        ''' that operation's Completed event then reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' An endpoint counts as local only when its host is localhost, in any letter case, and its
        ''' port is 1024 or higher; Nothing returns False. Example: localhost on port 8080 gives
        ''' True, while the same host on default port 80 gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Handlers receive the proxy that raised the event as sender.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub GetFileOfGroupCompletedEventHandler(ByVal sender As Object, ByVal e As GetFileOfGroupCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetFileOfGroupCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw response array until Result is read; the base class keeps the error, the
        ''' cancel flag and the user state.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' RaiseExceptionIfNecessary throws InvalidOperationException if the call was
                ' cancelled, or TargetInvocationException wrapping Error if it failed. Check
                ' Cancelled and Error before reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub GetNextGroupCompletedEventHandler(ByVal sender As Object, ByVal e As GetNextGroupCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetNextGroupCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' Uses the same guard, then converts element 0 to Long.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Uses the base args type because UpdateLog produces no result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub UpdateLogCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub LoginCompletedEventHandler(ByVal sender As Object, ByVal e As LoginCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LoginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Uses the same guard, then converts element 0 to Boolean.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub Prova_ODBCCompletedEventHandler(ByVal sender As Object, ByVal e As Prova_ODBCCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Prova_ODBCCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' Uses the same guard; element 0 is the DataSet returned by Prova_ODBC.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Uses the base args type because Prova_Mia produces no result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub Prova_MiaCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
End Namespace
