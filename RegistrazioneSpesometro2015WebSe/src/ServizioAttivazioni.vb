Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

'''<summary>
''' Client of the licence-activation web service. The caller sets Url to the service's address;
''' each XxxAsync call raises XxxCompleted with the service's answer or its error.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.36392"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="ServizioAttivazioniSoap", [Namespace]:="http://tempuri.org/")>  _
Partial Public Class ServizioAttivazioni
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

    
    ''' <summary>
    ''' Holds the callback given to InvokeAsync for AttivaLicenza. It stays Nothing until the first
    ''' AttivaLicenzaAsync call creates it, and every later call on this instance reuses that same
    ''' delegate. The five fields below follow the same rule for their own operations.
    ''' </summary>
    Private AttivaLicenzaOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Created by the first VerificaLicenzaAsync call and reused afterwards.
    ''' </summary>
    Private VerificaLicenzaOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Created by the first DisattivazioneLicenzaAsync call and reused afterwards.
    ''' </summary>
    Private DisattivazioneLicenzaOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Created by the first PubblicaGUIDClienteAsync call and reused afterwards.
    ''' </summary>
    Private PubblicaGUIDClienteOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Created by the first CodiceAttivazioneAsync call and reused afterwards.
    ''' </summary>
    Private CodiceAttivazioneOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Created by the first RestituisciDatasetAsync call and reused afterwards.
    ''' </summary>
    Private RestituisciDatasetOperationCompleted As System.Threading.SendOrPostCallback
    
    '''<remarks/>
    Public Event AttivaLicenzaCompleted As AttivaLicenzaCompletedEventHandler
    
    '''<remarks/>
    Public Event VerificaLicenzaCompleted As VerificaLicenzaCompletedEventHandler
    
    '''<remarks/>
    Public Event DisattivazioneLicenzaCompleted As DisattivazioneLicenzaCompletedEventHandler
    
    '''<remarks/>
    Public Event PubblicaGUIDClienteCompleted As PubblicaGUIDClienteCompletedEventHandler
    
    '''<remarks/>
    Public Event CodiceAttivazioneCompleted As CodiceAttivazioneCompletedEventHandler
    
    '''<remarks/>
    Public Event RestituisciDatasetCompleted As RestituisciDatasetCompletedEventHandler
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AttivaLicenza", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function AttivaLicenza(ByVal GUIDCliente As String, ByVal CodiceAttivazione As String) As Boolean
        ' Invoke sends the SOAP request to Url and blocks until the answer arrives. The arguments
        ' are sent in the order of the method's parameters. A SOAP fault or a transport failure is
        ' thrown from here rather than returned.
        Dim results() As Object = Me.Invoke("AttivaLicenza", New Object() {GUIDCliente, CodiceAttivazione})
        ' Element 0 holds the operation's return value. Under Option Strict Off, CType turns a
        ' Nothing element into False instead of failing.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub AttivaLicenzaAsync(ByVal GUIDCliente As String, ByVal CodiceAttivazione As String)
        ' With Nothing as user state, the Completed handler receives Nothing in UserState.
        Me.AttivaLicenzaAsync(GUIDCliente, CodiceAttivazione, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub AttivaLicenzaAsync(ByVal GUIDCliente As String, ByVal CodiceAttivazione As String, ByVal userState As Object)
        ' The delegate is built once per instance. Every AttivaLicenzaAsync call checks it here
        ' before starting the request.
        If (Me.AttivaLicenzaOperationCompleted Is Nothing) Then
            Me.AttivaLicenzaOperationCompleted = AddressOf Me.OnAttivaLicenzaOperationCompleted
        End If
        ' InvokeAsync returns at once. When the request ends, with an answer or an error, the base
        ' class calls the delegate through the synchronization context that was current at this
        ' call. On a Windows Forms thread that is the UI thread; in a console program it is a
        ' thread-pool thread, which is why Esempio waits on its countdown before Main returns.
        Me.InvokeAsync("AttivaLicenza", New Object() {GUIDCliente, CodiceAttivazione}, Me.AttivaLicenzaOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Receives the InvokeCompletedEventArgs built by the base class and re-raises it as the typed
    ''' AttivaLicenzaCompleted event. The results, the error, the cancellation flag and the user
    ''' state pass through unchanged.
    ''' </summary>
    Private Sub OnAttivaLicenzaOperationCompleted(ByVal arg As Object)
        ' AttivaLicenzaCompletedEvent is the backing field that VB generates for the event. It is
        ' Nothing while no handler is attached, and in that case the outcome, including any error,
        ' is dropped without notice.
        If (Not (Me.AttivaLicenzaCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The typed arguments wrap the same Results array. Their Result property reads element
            ' 0 only after it has checked Error and Cancelled.
            RaiseEvent AttivaLicenzaCompleted(Me, New AttivaLicenzaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/VerificaLicenza", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function VerificaLicenza(ByVal GUIDCliente As String) As Boolean
        ' The GUID is the only parameter sent for this operation.
        Dim results() As Object = Me.Invoke("VerificaLicenza", New Object() {GUIDCliente})
        ' As in AttivaLicenza, a Nothing element gives False.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub VerificaLicenzaAsync(ByVal GUIDCliente As String)
        ' Handlers of this call see Nothing as UserState.
        Me.VerificaLicenzaAsync(GUIDCliente, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub VerificaLicenzaAsync(ByVal GUIDCliente As String, ByVal userState As Object)
        If (Me.VerificaLicenzaOperationCompleted Is Nothing) Then
            ' Built on first use, in the same way as the AttivaLicenza callback.
            Me.VerificaLicenzaOperationCompleted = AddressOf Me.OnVerificaLicenzaOperationCompleted
        End If
        ' Returns at once. OnVerificaLicenzaOperationCompleted runs later through the captured
        ' synchronization context.
        Me.InvokeAsync("VerificaLicenza", New Object() {GUIDCliente}, Me.VerificaLicenzaOperationCompleted, userState)
    End Sub
    
    Private Sub OnVerificaLicenzaOperationCompleted(ByVal arg As Object)
        ' When no handler is attached, the answer is discarded.
        If (Not (Me.VerificaLicenzaCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Error and Cancelled are carried over, so they surface when the handler reads Result.
            RaiseEvent VerificaLicenzaCompleted(Me, New VerificaLicenzaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DisattivazioneLicenza", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function DisattivazioneLicenza(ByVal GUIDCliente As String) As Boolean
        ' Blocks until the service answers; a fault is thrown, not returned.
        Dim results() As Object = Me.Invoke("DisattivazioneLicenza", New Object() {GUIDCliente})
        ' A Nothing element becomes False.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub DisattivazioneLicenzaAsync(ByVal GUIDCliente As String)
        ' Handlers of this call see Nothing as UserState.
        Me.DisattivazioneLicenzaAsync(GUIDCliente, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub DisattivazioneLicenzaAsync(ByVal GUIDCliente As String, ByVal userState As Object)
        If (Me.DisattivazioneLicenzaOperationCompleted Is Nothing) Then
            ' Built on first use and reused by later calls.
            Me.DisattivazioneLicenzaOperationCompleted = AddressOf Me.OnDisattivazioneLicenzaOperationCompleted
        End If
        ' Returns at once; the outcome arrives through OnDisattivazioneLicenzaOperationCompleted.
        Me.InvokeAsync("DisattivazioneLicenza", New Object() {GUIDCliente}, Me.DisattivazioneLicenzaOperationCompleted, userState)
    End Sub
    
    Private Sub OnDisattivazioneLicenzaOperationCompleted(ByVal arg As Object)
        ' Nothing is raised when no handler is attached.
        If (Not (Me.DisattivazioneLicenzaCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent DisattivazioneLicenzaCompleted(Me, New DisattivazioneLicenzaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PubblicaGUIDCliente", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function PubblicaGUIDCliente(ByVal GUIDCliente As String) As Boolean
        ' Blocks until the service answers; a fault is thrown, not returned.
        Dim results() As Object = Me.Invoke("PubblicaGUIDCliente", New Object() {GUIDCliente})
        ' A Nothing element becomes False.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub PubblicaGUIDClienteAsync(ByVal GUIDCliente As String)
        Me.PubblicaGUIDClienteAsync(GUIDCliente, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub PubblicaGUIDClienteAsync(ByVal GUIDCliente As String, ByVal userState As Object)
        If (Me.PubblicaGUIDClienteOperationCompleted Is Nothing) Then
            ' Built on first use and reused by later calls.
            Me.PubblicaGUIDClienteOperationCompleted = AddressOf Me.OnPubblicaGUIDClienteOperationCompleted
        End If
        ' Returns at once; the outcome arrives through OnPubblicaGUIDClienteOperationCompleted.
        Me.InvokeAsync("PubblicaGUIDCliente", New Object() {GUIDCliente}, Me.PubblicaGUIDClienteOperationCompleted, userState)
    End Sub
    
    Private Sub OnPubblicaGUIDClienteOperationCompleted(ByVal arg As Object)
        ' Nothing is raised when no handler is attached.
        If (Not (Me.PubblicaGUIDClienteCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent PubblicaGUIDClienteCompleted(Me, New PubblicaGUIDClienteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CodiceAttivazione", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function CodiceAttivazione(ByVal GUIDCliente As String) As String
        ' Unlike the four calls above, this one returns text, not a Boolean.
        Dim results() As Object = Me.Invoke("CodiceAttivazione", New Object() {GUIDCliente})
        ' CType leaves a Nothing element as Nothing, so a missing value reaches the caller as
        ' Nothing rather than "".
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub CodiceAttivazioneAsync(ByVal GUIDCliente As String)
        Me.CodiceAttivazioneAsync(GUIDCliente, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub CodiceAttivazioneAsync(ByVal GUIDCliente As String, ByVal userState As Object)
        If (Me.CodiceAttivazioneOperationCompleted Is Nothing) Then
            ' Built on first use and reused by later calls.
            Me.CodiceAttivazioneOperationCompleted = AddressOf Me.OnCodiceAttivazioneOperationCompleted
        End If
        ' Returns at once; the outcome arrives through OnCodiceAttivazioneOperationCompleted.
        Me.InvokeAsync("CodiceAttivazione", New Object() {GUIDCliente}, Me.CodiceAttivazioneOperationCompleted, userState)
    End Sub
    
    Private Sub OnCodiceAttivazioneOperationCompleted(ByVal arg As Object)
        ' Nothing is raised when no handler is attached.
        If (Not (Me.CodiceAttivazioneCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The text result is read later through CodiceAttivazioneCompletedEventArgs.Result,
            ' which rethrows a stored error.
            RaiseEvent CodiceAttivazioneCompleted(Me, New CodiceAttivazioneCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RestituisciDataset", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function RestituisciDataset(ByVal GUIDCliente As String) As System.Data.DataSet
        ' The answer's first element is expected to be a DataSet.
        Dim results() As Object = Me.Invoke("RestituisciDataset", New Object() {GUIDCliente})
        ' CType throws InvalidCastException when element 0 holds another type. A Nothing element
        ' passes through as Nothing.
        Return CType(results(0),System.Data.DataSet)
    End Function
    
    '''<remarks/>
    Public Overloads Sub RestituisciDatasetAsync(ByVal GUIDCliente As String)
        Me.RestituisciDatasetAsync(GUIDCliente, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub RestituisciDatasetAsync(ByVal GUIDCliente As String, ByVal userState As Object)
        If (Me.RestituisciDatasetOperationCompleted Is Nothing) Then
            ' Built on first use and reused by later calls.
            Me.RestituisciDatasetOperationCompleted = AddressOf Me.OnRestituisciDatasetOperationCompleted
        End If
        ' Returns at once; the outcome arrives through OnRestituisciDatasetOperationCompleted.
        Me.InvokeAsync("RestituisciDataset", New Object() {GUIDCliente}, Me.RestituisciDatasetOperationCompleted, userState)
    End Sub
    
    Private Sub OnRestituisciDatasetOperationCompleted(ByVal arg As Object)
        ' Nothing is raised when no handler is attached.
        If (Not (Me.RestituisciDatasetCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent RestituisciDatasetCompleted(Me, New RestituisciDatasetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.36392"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class AttivaLicenzaCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The Results array from the base class's completion arguments, kept as given. Only element 0
    ''' is read.
    ''' </summary>
    Private results() As Object
    
    ''' <summary>
    ''' Friend, so only code in this assembly builds these arguments, as
    ''' OnAttivaLicenzaOperationCompleted does. The base constructor keeps the error, the
    ''' cancellation flag and the user state.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As Boolean
        Get
            ' RaiseExceptionIfNecessary throws a TargetInvocationException that wraps Error when
            ' the call failed, and an InvalidOperationException when it was cancelled. A handler
            ' should therefore test Error before it reads Result, as Esempio's Mostra does.
            Me.RaiseExceptionIfNecessary
            ' Reached only when there was neither an error nor a cancellation. A Nothing element
            ' then gives False.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.36392"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class VerificaLicenzaCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Holds the Results array unchanged; only element 0 is read.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        ' The array is held by reference; it is not copied.
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As Boolean
        Get
            ' Rethrows a stored error or a cancellation before any value is read.
            Me.RaiseExceptionIfNecessary
            ' A Nothing element gives False.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.36392"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class DisattivazioneLicenzaCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Holds the Results array unchanged; only element 0 is read.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As Boolean
        Get
            ' Rethrows a stored error or a cancellation before any value is read.
            Me.RaiseExceptionIfNecessary
            ' A Nothing element gives False.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.36392"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class PubblicaGUIDClienteCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Holds the Results array unchanged; only element 0 is read.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As Boolean
        Get
            ' Rethrows a stored error or a cancellation before any value is read.
            Me.RaiseExceptionIfNecessary
            ' A Nothing element gives False.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.36392"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class CodiceAttivazioneCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Holds the Results array unchanged; only element 0 is read.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' Rethrows a stored error or a cancellation before the text is read.
            Me.RaiseExceptionIfNecessary
            ' Unlike the Boolean results, a Nothing element stays Nothing here, so callers must
            ' handle a missing code.
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class
