' Calls a SOAP web service with three operations: a no-argument greeting, a hash lookup keyed by
' one string, and a registration that sends two strings and receives a string array. Each
' operation has a blocking form built on Invoke, plus a pair of Async overloads built on
' InvokeAsync that end by raising a completion event. Each event carries an args object that holds
' the raw result array. The endpoint comes from application settings when the class is built. A
' private flag records whether UseDefaultCredentials was chosen by the caller, so that moving from
' a local endpoint to a remote one can clear credentials that were only switched on automatically.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace valnetec
    
    ''' <summary>
    ''' Request and response elements use the binding namespace given here. Each operation's SOAP
    ''' action is that namespace followed by the operation name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="FtpPortalSoap", [Namespace]:="http://tempuri.org/Pos.ec/FtpPortal")>  _
    Public Class FtpPortal
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created lazily on the first async call of the operation and then reused. It routes the
        ''' completion of InvokeAsync back into this class.
        ''' </summary>
        Private HelloWorldOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FtpPortalGetHash2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private FtpPortalRegisterServerOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has set UseDefaultCredentials, or once the constructor finds a
        ''' non-local endpoint. While it is false, the Url setter may turn default credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The assignment to Url goes through the shadowing setter below. The setter runs before
        ''' the flag is set, so the flag still holds False at that point.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.Settings.WebFtp_valnetec1_FtpPortal
            ' A local endpoint (host localhost, port 1024 or above) gets default credentials
            ' automatically. The flag stays False, so a later switch to a remote Url can undo
            ' this.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Url shadows the base property rather than overriding it. Code that sets Url through a
        ''' reference typed as the base class skips the credential reset below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The reset applies only when the old Url is local, credentials were never set by
                ' the caller, and the new Url is not local. For example, going from localhost port
                ' 8080 to a remote host clears them, but going from one local port to another
                ' keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' The base property is used so that this automatic change does not mark the
                    ' credentials as set by the caller.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Setting this property through this class makes the caller's choice final, and later Url
        ''' changes leave it as it is.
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
        
        Public Event HelloWorldCompleted As HelloWorldCompletedEventHandler
        
        Public Event FtpPortalGetHash2Completed As FtpPortalGetHash2CompletedEventHandler
        
        Public Event FtpPortalRegisterServerCompleted As FtpPortalRegisterServerCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal, wrapped style: the arguments travel as child elements of an element
        ''' named after the operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Pos.ec/FtpPortal/HelloWorld", RequestNamespace:="http://tempuri.org/Pos.ec/FtpPortal", ResponseNamespace:="http://tempuri.org/Pos.ec/FtpPortal", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HelloWorld() As <System.Xml.Serialization.XmlElementAttribute("HelloWorldResult")> String
            ' Invoke returns the deserialized return values as an object array. The method result
            ' is element 0.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub HelloWorldAsync()
            Me.HelloWorldAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' userState is handed back in the completion event's args. It is also the token that
        ''' CancelAsync matches on.
        ''' </summary>
        Public Overloads Sub HelloWorldAsync(ByVal userState As Object)
            ' Building the delegate once avoids a new allocation on every call.
            If (Me.HelloWorldOperationCompleted Is Nothing) Then
                Me.HelloWorldOperationCompleted = AddressOf Me.OnHelloWorldOperationCompleted
            End If
            Me.InvokeAsync("HelloWorld", New Object(-1) {}, Me.HelloWorldOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' InvokeAsync calls this method with an InvokeCompletedEventArgs. Its results, error,
        ''' cancelled flag and user state are copied into the typed args for subscribers.
        ''' </summary>
        Private Sub OnHelloWorldOperationCompleted(ByVal arg As Object)
            ' HelloWorldCompletedEvent is the backing field Visual Basic creates for the event.
            ' When no handler is attached, the callback does nothing and the outcome is dropped.
            If (Not (Me.HelloWorldCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent HelloWorldCompleted(Me, New HelloWorldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The sn argument is serialized as an element named sn inside the request wrapper.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Pos.ec/FtpPortal/FtpPortalGetHash2", RequestNamespace:="http://tempuri.org/Pos.ec/FtpPortal", ResponseNamespace:="http://tempuri.org/Pos.ec/FtpPortal", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FtpPortalGetHash2(ByVal sn As String) As <System.Xml.Serialization.XmlElementAttribute("FtpPortalGetHash2Result")> String
            ' A Nothing sn is still placed in the argument array. How it is written to the wire is
            ' left to the SOAP serializer.
            Dim results() As Object = Me.Invoke("FtpPortalGetHash2", New Object() {sn})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub FtpPortalGetHash2Async(ByVal sn As String)
            Me.FtpPortalGetHash2Async(sn, Nothing)
        End Sub
        
        ''' <summary>
        ''' Works the same way as HelloWorldAsync: the delegate is created once and the outcome is
        ''' delivered through FtpPortalGetHash2Completed.
        ''' </summary>
        Public Overloads Sub FtpPortalGetHash2Async(ByVal sn As String, ByVal userState As Object)
            If (Me.FtpPortalGetHash2OperationCompleted Is Nothing) Then
                Me.FtpPortalGetHash2OperationCompleted = AddressOf Me.OnFtpPortalGetHash2OperationCompleted
            End If
            Me.InvokeAsync("FtpPortalGetHash2", New Object() {sn}, Me.FtpPortalGetHash2OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Subscribers read the hash string from Result. Reading it re-throws any error from the
        ''' call.
        ''' </summary>
        Private Sub OnFtpPortalGetHash2OperationCompleted(ByVal arg As Object)
            If (Not (Me.FtpPortalGetHash2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FtpPortalGetHash2Completed(Me, New FtpPortalGetHash2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The return value is an array element whose items are named string. Items are declared
        ''' non-nullable.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Pos.ec/FtpPortal/FtpPortalRegisterServer", RequestNamespace:="http://tempuri.org/Pos.ec/FtpPortal", ResponseNamespace:="http://tempuri.org/Pos.ec/FtpPortal", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FtpPortalRegisterServer(ByVal sn As String, ByVal Hash1 As String) As <System.Xml.Serialization.XmlArrayAttribute("FtpPortalRegisterServerResult"), System.Xml.Serialization.XmlArrayItemAttribute("string", IsNullable:=false)> String()
            Dim results() As Object = Me.Invoke("FtpPortalRegisterServer", New Object() {sn, Hash1})
            ' Element 0 holds the whole deserialized array, which is cast directly to String().
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub FtpPortalRegisterServerAsync(ByVal sn As String, ByVal Hash1 As String)
            Me.FtpPortalRegisterServerAsync(sn, Hash1, Nothing)
        End Sub
        
        ''' <summary>
        ''' Both strings are sent in declaration order, sn then Hash1, matching the parameter order
        ''' the service expects.
        ''' </summary>
        Public Overloads Sub FtpPortalRegisterServerAsync(ByVal sn As String, ByVal Hash1 As String, ByVal userState As Object)
            If (Me.FtpPortalRegisterServerOperationCompleted Is Nothing) Then
                Me.FtpPortalRegisterServerOperationCompleted = AddressOf Me.OnFtpPortalRegisterServerOperationCompleted
            End If
            Me.InvokeAsync("FtpPortalRegisterServer", New Object() {sn, Hash1}, Me.FtpPortalRegisterServerOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The results array is passed to the args unchanged, and the cast to String() waits until
        ''' Result is read.
        ''' </summary>
        Private Sub OnFtpPortalRegisterServerOperationCompleted(ByVal arg As Object)
            If (Not (Me.FtpPortalRegisterServerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FtpPortalRegisterServerCompleted(Me, New FtpPortalRegisterServerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending async call whose userState matches. Calls started with the overloads
        ''' that pass Nothing all share the same Nothing token.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether the endpoint counts as local for the default-credentials rule in the
        ''' constructor and the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing Url counts as not local, so the constructor then marks credentials as
            ' explicitly set.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' New Uri throws UriFormatException for a relative or malformed string, and the
            ' exception surfaces from the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Holds the outcome of an async HelloWorld call until a subscriber reads Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class HelloWorldCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The object array from InvokeAsync, kept as is. It is only cast when Result is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Returns element 0 as a string. Reading it after a failed or cancelled call throws
        ''' instead.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                ' AsyncCompletedEventArgs throws here: a TargetInvocationException wrapping the
                ' error if one occurred, or an InvalidOperationException if the call was
                ' cancelled.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class FtpPortalGetHash2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The hash string from element 0, available only when the call neither failed nor was
        ''' cancelled.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class FtpPortalRegisterServerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 0 holds the registration reply, already deserialized as a string array.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Returns the string array from the reply. It throws if the call failed or was cancelled.
        ''' </summary>
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Signatures for subscribers of the three completion events. The sender is the proxy instance
    ''' that made the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub HelloWorldCompletedEventHandler(ByVal sender As Object, ByVal e As HelloWorldCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub FtpPortalGetHash2CompletedEventHandler(ByVal sender As Object, ByVal e As FtpPortalGetHash2CompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub FtpPortalRegisterServerCompletedEventHandler(ByVal sender As Object, ByVal e As FtpPortalRegisterServerCompletedEventArgs)
    
End Namespace
