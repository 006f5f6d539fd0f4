' Calls a second SOAP service through RedirectService, which exposes two parameterless operations,
' Refresh and RedirectTo, each returning a String. Each operation comes as a blocking call, a
' Begin/End pair and an event-based Async call, and all of them reach the base
' SoapHttpClientProtocol by operation name. Event-based completions go through a per-operation
' cached callback that wraps the results in RefreshCompletedEventArgs or
' RedirectToCompletedEventArgs and raises the matching event. The Url and UseDefaultCredentials
' properties share a flag that decides whether leaving a localhost endpoint clears default
' credentials.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Redirect
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="RedirectServiceSoap", [Namespace]:="http://www.zalrivia.com/RedirectService.asmx")>  _
    Public Class RedirectService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' These two callbacks are created lazily by the Async methods and then reused for every
        ''' later call of the same operation.
        ''' </summary>
        Private RefreshOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RedirectToOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Set True by any assignment to UseDefaultCredentials, or by the constructor when its URL
        ''' is not local. While it stays True, Url changes never touch credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = "http://www.ralbemex.com/redirectservice.asmx"
            ' The fixed URL is not localhost, so the Else branch runs. Default credentials stay at
            ' the base default and are marked as explicitly chosen.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Because this is Shadows, code holding a base-class reference sets the URL without the
        ''' credential check below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are cleared only when switching from a local URL to a
                ' non-local one before the caller ever set them. A relative or malformed value
                ' throws from New Uri here, before MyBase.Url changes.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, whatever the value, freezes the credential choice against later Url
        ''' changes.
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
        
        Public Event RefreshCompleted As RefreshCompletedEventHandler
        
        Public Event RedirectToCompleted As RedirectToCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.zalrivia.com/RedirectService.asmx/Refresh", RequestNamespace:="http://www.zalrivia.com/RedirectService.asmx", ResponseNamespace:="http://www.zalrivia.com/RedirectService.asmx", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Refresh() As String
            ' Refresh sends an empty argument array and returns response element 0 converted to
            ' String.
            Dim results() As Object = Me.Invoke("Refresh", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Pass the returned IAsyncResult to EndRefresh, which waits for the reply and rethrows any
        ''' error from the call.
        ''' </summary>
        Public Function BeginRefresh(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Refresh", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndRefresh(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub RefreshAsync()
            Me.RefreshAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' The callback field is filled on first use. userState is passed on so that CancelAsync
        ''' and the Completed handler can identify this call.
        ''' </summary>
        Public Overloads Sub RefreshAsync(ByVal userState As Object)
            If (Me.RefreshOperationCompleted Is Nothing) Then
                Me.RefreshOperationCompleted = AddressOf Me.OnRefreshOperationCompleted
            End If
            Me.InvokeAsync("Refresh", New Object(-1) {}, Me.RefreshOperationCompleted, userState)
        End Sub
        
        Private Sub OnRefreshOperationCompleted(ByVal arg As Object)
            ' The event's backing delegate is checked first, so nothing is built or raised when no
            ' handler is attached.
            If (Not (Me.RefreshCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RefreshCompleted(Me, New RefreshCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.zalrivia.com/RedirectService.asmx/RedirectTo", RequestNamespace:="http://www.zalrivia.com/RedirectService.asmx", ResponseNamespace:="http://www.zalrivia.com/RedirectService.asmx", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RedirectTo() As String
            ' Follows the same pattern as Refresh: no parameters, and element 0 is returned as a
            ' String.
            Dim results() As Object = Me.Invoke("RedirectTo", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginRedirectTo(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RedirectTo", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndRedirectTo(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub RedirectToAsync()
            Me.RedirectToAsync(Nothing)
        End Sub
        
        Public Overloads Sub RedirectToAsync(ByVal userState As Object)
            If (Me.RedirectToOperationCompleted Is Nothing) Then
                Me.RedirectToOperationCompleted = AddressOf Me.OnRedirectToOperationCompleted
            End If
            ' Completion arrives later through OnRedirectToOperationCompleted and the
            ' RedirectToCompleted event.
            Me.InvokeAsync("RedirectTo", New Object(-1) {}, Me.RedirectToOperationCompleted, userState)
        End Sub
        
        Private Sub OnRedirectToOperationCompleted(ByVal arg As Object)
            If (Not (Me.RedirectToCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RedirectToCompleted(Me, New RedirectToCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Aborts the pending event-based call registered under this userState, and its Completed
        ''' event then reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for host localhost, in any case, on port 1024 or above, and False for
        ''' Nothing. For example, localhost on port 5000 is local, but localhost on port 80 is not.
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub RefreshCompletedEventHandler(ByVal sender As Object, ByVal e As RefreshCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RefreshCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Keeps the response array; Result reads element 0 after RaiseExceptionIfNecessary.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' This guard throws if the call failed or was cancelled, so read Error and
                ' Cancelled first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub RedirectToCompletedEventHandler(ByVal sender As Object, ByVal e As RedirectToCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RedirectToCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Uses the same guard as RefreshCompletedEventArgs, returning the RedirectTo
                ' string.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
