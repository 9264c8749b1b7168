' A client for a remote SOAP web service that exposes three operations with no parameters. Each
' operation can be called as a blocking call or as an asynchronous call that reports back through
' an event. Blocking calls go through Invoke and cast the first response part. Asynchronous calls
' go through InvokeAsync with a cached callback, which wraps the outcome in that operation's
' event-args class and raises the matching Completed event. The constructor, the Url setter and
' the UseDefaultCredentials setter share one flag, which decides whether default credentials are
' turned on and off automatically for localhost endpoints on high ports.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace DraroLorWs
    
    ''' <summary>
    ''' The base protocol class handles SOAP serialization and HTTP transport; this class only names
    ''' the operations and adapts their results.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each completion delegate is created on the first asynchronous call of its operation and
        ''' reused for every later call.
        ''' </summary>
        Private GetLetterTagsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLastSyncDateTimeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLetterTagsCustomFieldCountsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This flag becomes true once the caller sets UseDefaultCredentials or the starting
        ''' endpoint is not local. While it stays false, moving Url away from a local endpoint turns
        ''' default credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The endpoint is read from the application's settings and assigned through the
            ' shadowed Url setter.
            Me.Url = My.MySettings.Default.RenleVan_DraroLorWs_Service
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' The shadowed setter marks the flag true, so the next line must run after it. It
                ' records that credentials were turned on automatically, not by the caller;
                ' reversing the order would stop the Url setter from undoing them.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local starting endpoint counts as an explicit choice, so later Url changes
                ' never alter UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Only automatically enabled credentials are undone. For example, moving from
                ' localhost on port 8080 to a remote host resets them, but nothing changes if the
                ' caller had set UseDefaultCredentials or the new address is also local.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writing the base property directly keeps the explicit flag false.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Any assignment by a caller, true or false, pins the setting so the Url setter
                ' leaves it alone from then on.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event GetLetterTagsCompleted As GetLetterTagsCompletedEventHandler
        
        '''<remarks/>
        Public Event GetLastSyncDateTimeCompleted As GetLastSyncDateTimeCompletedEventHandler
        
        '''<remarks/>
        Public Event GetLetterTagsCustomFieldCountsCompleted As GetLetterTagsCustomFieldCountsCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetLetterTags", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLetterTags() As System.Data.DataSet
            ' This call blocks until the response arrives, and a SOAP fault surfaces as an
            ' exception from Invoke. Element 0 of the response parts holds the returned DataSet.
            Dim results() As Object = Me.Invoke("GetLetterTags", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetLetterTagsAsync()
            ' This overload passes no state token; completion still arrives through
            ' GetLetterTagsCompleted.
            Me.GetLetterTagsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetLetterTagsAsync(ByVal userState As Object)
            If (Me.GetLetterTagsOperationCompleted Is Nothing) Then
                Me.GetLetterTagsOperationCompleted = AddressOf Me.OnGetLetterTagsOperationCompleted
            End If
            ' InvokeAsync returns at once. The callback later receives an InvokeCompletedEventArgs
            ' carrying results, error, cancellation status and the userState.
            Me.InvokeAsync("GetLetterTags", New Object(-1) {}, Me.GetLetterTagsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLetterTagsOperationCompleted(ByVal arg As Object)
            ' Nothing is raised when no handler is attached, so the outcome of an unobserved call
            ' is dropped, including any error.
            If (Not (Me.GetLetterTagsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetLetterTagsCompleted(Me, New GetLetterTagsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetLastSyncDateTime", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLastSyncDateTime() As Object
            ' The result is typed as Object, so callers must cast whatever value the deserializer
            ' produced.
            Dim results() As Object = Me.Invoke("GetLastSyncDateTime", New Object(-1) {})
            Return CType(results(0),Object)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetLastSyncDateTimeAsync()
            ' This overload passes no state token; completion arrives through
            ' GetLastSyncDateTimeCompleted.
            Me.GetLastSyncDateTimeAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetLastSyncDateTimeAsync(ByVal userState As Object)
            If (Me.GetLastSyncDateTimeOperationCompleted Is Nothing) Then
                Me.GetLastSyncDateTimeOperationCompleted = AddressOf Me.OnGetLastSyncDateTimeOperationCompleted
            End If
            ' This follows the same pattern as GetLetterTagsAsync, with its own cached callback
            ' and event.
            Me.InvokeAsync("GetLastSyncDateTime", New Object(-1) {}, Me.GetLastSyncDateTimeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLastSyncDateTimeOperationCompleted(ByVal arg As Object)
            ' When no handler is attached, the completed result is discarded.
            If (Not (Me.GetLastSyncDateTimeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetLastSyncDateTimeCompleted(Me, New GetLastSyncDateTimeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetLetterTagsCustomFieldCounts", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLetterTagsCustomFieldCounts() As Object
            ' The result is typed as Object, so callers must cast the deserialized value
            ' themselves.
            Dim results() As Object = Me.Invoke("GetLetterTagsCustomFieldCounts", New Object(-1) {})
            Return CType(results(0),Object)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetLetterTagsCustomFieldCountsAsync()
            Me.GetLetterTagsCustomFieldCountsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetLetterTagsCustomFieldCountsAsync(ByVal userState As Object)
            If (Me.GetLetterTagsCustomFieldCountsOperationCompleted Is Nothing) Then
                Me.GetLetterTagsCustomFieldCountsOperationCompleted = AddressOf Me.OnGetLetterTagsCustomFieldCountsOperationCompleted
            End If
            ' This follows the same pattern as the other asynchronous methods, using this
            ' operation's cached callback.
            Me.InvokeAsync("GetLetterTagsCustomFieldCounts", New Object(-1) {}, Me.GetLetterTagsCustomFieldCountsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLetterTagsCustomFieldCountsOperationCompleted(ByVal arg As Object)
            ' When no handler is attached, the completed result is discarded.
            If (Not (Me.GetLetterTagsCustomFieldCountsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetLetterTagsCustomFieldCountsCompleted(Me, New GetLetterTagsCustomFieldCountsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' This forwards to the base class to cancel the pending asynchronous call started with
            ' the same userState. The matching Completed event then reports Cancelled.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A null or empty URL is treated as not local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A malformed URL makes the Uri constructor throw, and the exception propagates out of
            ' the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetLetterTagsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This holds the raw response parts from the completed call. Element 0 is meaningful only
        ''' when the call succeeded.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' This throws if the call failed or was cancelled, wrapping the error or reporting
                ' cancellation, so results is never indexed in those cases.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetLastSyncDateTimeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This holds the raw response parts; element 0 is the service's return value when the call
        ''' succeeded.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                ' Failure or cancellation throws here before the array is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetLetterTagsCustomFieldCountsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This holds the raw response parts; element 0 is the service's return value when the call
        ''' succeeded.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                ' Failure or cancellation throws here before the array is read, as in the other
                ' Completed argument classes.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetLetterTagsCompletedEventHandler(ByVal sender As Object, ByVal e As GetLetterTagsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetLastSyncDateTimeCompletedEventHandler(ByVal sender As Object, ByVal e As GetLastSyncDateTimeCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetLetterTagsCustomFieldCountsCompletedEventHandler(ByVal sender As Object, ByVal e As GetLetterTagsCustomFieldCountsCompletedEventArgs)
    
End Namespace
