' Calls a SOAP web service that returns schema files as bytes by name, a version string by name,
' another byte payload and a DataSet, and offers each operation both as a blocking call and as an
' event-based asynchronous call. Blocking calls go through Invoke and cast element 0 of the
' returned array. Asynchronous calls go through InvokeAsync with a callback created on first use,
' which wraps the outcome in a typed completed-args object and raises the matching event. The
' endpoint comes from application settings. The shadowed Url and UseDefaultCredentials properties
' keep default credentials on for a localhost endpoint on port 1024 or above until the caller sets
' credentials itself or points the proxy elsewhere.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace OBTAFENSchemaService
    
    ''' <summary>
    ''' The SOAP binding attribute ties every operation below to one service namespace, which the
    ''' request and response namespaces on each method repeat.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="OBTAFENSchemaServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class OBTAFENSchemaService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for DownLoadXmlSchemaAsync, built on the first asynchronous call and
        ''' reused afterwards; the other three callback fields follow the same pattern for their own
        ''' operations.
        ''' </summary>
        Private DownLoadXmlSchemaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetXmlSchemaVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DownLoadFITextOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DS_SchemaVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while the default credentials chosen by the constructor for a local endpoint
        ''' are still in force; once true, the Url setter no longer touches UseDefaultCredentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = Global.BelviRex.My.MySettings.Default.BelviRex_OBTAFENSchemaService_OBTAFENSchemaService
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base Url is replaced only after the check, because the check needs the old
                ' value.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, even of the current value, marks the choice as explicit, so later Url
        ''' changes leave it alone.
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
        
        ''' <summary>
        ''' Raised from the completion callbacks below once the matching asynchronous call finishes,
        ''' fails or is cancelled; handlers read the outcome from the event arguments.
        ''' </summary>
        Public Event DownLoadXmlSchemaCompleted As DownLoadXmlSchemaCompletedEventHandler
        
        Public Event GetXmlSchemaVersionCompleted As GetXmlSchemaVersionCompletedEventHandler
        
        Public Event DownLoadFITextCompleted As DownLoadFITextCompletedEventHandler
        
        Public Event DS_SchemaVersionCompleted As DS_SchemaVersionCompletedEventHandler
        
        ''' <summary>
        ''' Sends the schema name as a document-literal wrapped request and blocks until the reply
        ''' arrives; the response element is base64 text that the serializer turns back into bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DownLoadXmlSchema", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DownLoadXmlSchema(ByVal schemaName As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Invoke returns the deserialized out values in order, so element 0 is the return
            ' value; a SOAP fault from the server surfaces here as a SoapException.
            Dim results() As Object = Me.Invoke("DownLoadXmlSchema", New Object() {schemaName})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub DownLoadXmlSchemaAsync(ByVal schemaName As String)
            Me.DownLoadXmlSchemaAsync(schemaName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the call without blocking; userState comes back in the event arguments and is the
        ''' key CancelAsync uses to find this call.
        ''' </summary>
        Public Overloads Sub DownLoadXmlSchemaAsync(ByVal schemaName As String, ByVal userState As Object)
            If (Me.DownLoadXmlSchemaOperationCompleted Is Nothing) Then
                Me.DownLoadXmlSchemaOperationCompleted = AddressOf Me.OnDownLoadXmlSchemaOperationCompleted
            End If
            Me.InvokeAsync("DownLoadXmlSchema", New Object() {schemaName}, Me.DownLoadXmlSchemaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the InvokeCompletedEventArgs that InvokeAsync produces and does nothing when no
        ''' handler is attached, since DownLoadXmlSchemaCompletedEvent is the hidden backing field
        ''' of the event.
        ''' </summary>
        Private Sub OnDownLoadXmlSchemaOperationCompleted(ByVal arg As Object)
            If (Not (Me.DownLoadXmlSchemaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The whole result array is handed over; the value is only unpacked, and any error
                ' rethrown, when a handler reads Result.
                RaiseEvent DownLoadXmlSchemaCompleted(Me, New DownLoadXmlSchemaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request shape as DownLoadXmlSchema, but the reply is a plain string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetXmlSchemaVersion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetXmlSchemaVersion(ByVal schemaName As String) As String
            Dim results() As Object = Me.Invoke("GetXmlSchemaVersion", New Object() {schemaName})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetXmlSchemaVersionAsync(ByVal schemaName As String)
            Me.GetXmlSchemaVersionAsync(schemaName, Nothing)
        End Sub
        
        Public Overloads Sub GetXmlSchemaVersionAsync(ByVal schemaName As String, ByVal userState As Object)
            If (Me.GetXmlSchemaVersionOperationCompleted Is Nothing) Then
                Me.GetXmlSchemaVersionOperationCompleted = AddressOf Me.OnGetXmlSchemaVersionOperationCompleted
            End If
            Me.InvokeAsync("GetXmlSchemaVersion", New Object() {schemaName}, Me.GetXmlSchemaVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetXmlSchemaVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetXmlSchemaVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetXmlSchemaVersionCompleted(Me, New GetXmlSchemaVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes no arguments, so an empty parameter array (upper bound -1) is sent; the reply is
        ''' base64 bytes, as with DownLoadXmlSchema.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DownLoadFIText", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DownLoadFIText() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("DownLoadFIText", New Object(-1) {})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub DownLoadFITextAsync()
            Me.DownLoadFITextAsync(Nothing)
        End Sub
        
        Public Overloads Sub DownLoadFITextAsync(ByVal userState As Object)
            If (Me.DownLoadFITextOperationCompleted Is Nothing) Then
                Me.DownLoadFITextOperationCompleted = AddressOf Me.OnDownLoadFITextOperationCompleted
            End If
            Me.InvokeAsync("DownLoadFIText", New Object(-1) {}, Me.DownLoadFITextOperationCompleted, userState)
        End Sub
        
        Private Sub OnDownLoadFITextOperationCompleted(ByVal arg As Object)
            If (Not (Me.DownLoadFITextCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DownLoadFITextCompleted(Me, New DownLoadFITextCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The reply carries a serialized DataSet, which the XML serializer rebuilds before the
        ''' cast.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DS_SchemaVersion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DS_SchemaVersion() As System.Data.DataSet
            Dim results() As Object = Me.Invoke("DS_SchemaVersion", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub DS_SchemaVersionAsync()
            Me.DS_SchemaVersionAsync(Nothing)
        End Sub
        
        Public Overloads Sub DS_SchemaVersionAsync(ByVal userState As Object)
            If (Me.DS_SchemaVersionOperationCompleted Is Nothing) Then
                Me.DS_SchemaVersionOperationCompleted = AddressOf Me.OnDS_SchemaVersionOperationCompleted
            End If
            Me.InvokeAsync("DS_SchemaVersion", New Object(-1) {}, Me.DS_SchemaVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OnDS_SchemaVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.DS_SchemaVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DS_SchemaVersionCompleted(Me, New DS_SchemaVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Only forwards to the base method; a pending call started with the same userState is
        ''' cancelled, and its Completed event then reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing URL counts as not local rather than reaching the Uri constructor below.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw UriFormatException,
            ' which escapes to the Url setter or the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Outcome of DownLoadXmlSchemaAsync; the other three argument classes differ only in the type
    ''' Result is cast to.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DownLoadXmlSchemaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                ' Throws InvalidOperationException if the call was cancelled and
                ' TargetInvocationException wrapping Error if it failed, so results(0) is only
                ' read after success.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetXmlSchemaVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DownLoadFITextCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DS_SchemaVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signatures for the four Completed events; each receives the proxy as sender.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub DownLoadXmlSchemaCompletedEventHandler(ByVal sender As Object, ByVal e As DownLoadXmlSchemaCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub GetXmlSchemaVersionCompletedEventHandler(ByVal sender As Object, ByVal e As GetXmlSchemaVersionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub DownLoadFITextCompletedEventHandler(ByVal sender As Object, ByVal e As DownLoadFITextCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub DS_SchemaVersionCompletedEventHandler(ByVal sender As Object, ByVal e As DS_SchemaVersionCompletedEventArgs)
    
End Namespace
