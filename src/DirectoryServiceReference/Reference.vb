' Wraps the directory service contract in a ClientBase proxy that offers two calling styles per
' operation: Begin/End methods and event-based ...Async methods. An ...Async call caches three
' delegates on first use and hands its arguments as an Object array to ClientBase.InvokeAsync.
' InvokeAsync runs the matching OnBegin method, then the OnEnd method, which packs the reply into
' an Object array, then the On...Completed method, which raises the typed completion event.
' Begin/End calls go through the Channel property to a private ChannelBase subclass that invokes
' operations by name. Opening and closing the client follow the same event-based path.
Option Strict On
Option Explicit On


Namespace Palette.DirectoryServiceReference
    
    ''' <summary>
    ''' Carries the outcome of a GetFiles call to GetFilesCompleted handlers, along with the error,
    ''' the cancellation flag and the caller-supplied state.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetFilesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply values packed by OnEndGetFiles; index 0 holds the returned collection.
        ''' </summary>
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading Result rethrows the call's failure instead of returning a value.
        ''' RaiseExceptionIfNecessary throws when Error is set or the call was cancelled, so
        ''' handlers should check those first.
        ''' </summary>
        Public ReadOnly Property Result() As System.Collections.ObjectModel.ObservableCollection(Of String)
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Collections.ObjectModel.ObservableCollection(Of String))
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape as GetFilesCompletedEventArgs, but for GetMap, whose single reply value is a
    ''' String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetMapCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws like GetFilesCompletedEventArgs.Result on error or cancellation; otherwise
        ''' returns results(0) cast to String.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Proxy for the directory service. Each instance holds its own channel from ClientBase and its
    ''' own cache of async delegates, so events are raised on the instance that started the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class DirectoryServiceClient
        Inherits System.ServiceModel.ClientBase(Of Palette.DirectoryServiceReference.IDirectoryService)
        Implements Palette.DirectoryServiceReference.IDirectoryService
        
        ''' <summary>
        ''' This delegate and the ones below are built on first use by the matching ...Async method
        ''' and reused afterwards, so repeated calls do not allocate new delegates.
        ''' </summary>
        Private onBeginGetFilesDelegate As BeginOperationDelegate
        
        Private onEndGetFilesDelegate As EndOperationDelegate
        
        Private onGetFilesCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetMapDelegate As BeginOperationDelegate
        
        Private onEndGetMapDelegate As EndOperationDelegate
        
        Private onGetMapCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginOpenDelegate As BeginOperationDelegate
        
        Private onEndOpenDelegate As EndOperationDelegate
        
        Private onOpenCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginCloseDelegate As BeginOperationDelegate
        
        Private onEndCloseDelegate As EndOperationDelegate
        
        Private onCloseCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Takes the endpoint for this contract from configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects a named endpoint from configuration; the overloads below also override its
        ''' address or supply the binding directly.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Exposes the HTTP cookie store only when the binding provides a cookie container manager.
        ''' Without one, the getter returns Nothing and the setter throws.
        ''' </summary>
        Public Property CookieContainer() As System.Net.CookieContainer
            Get
                Dim cookieContainerManager As System.ServiceModel.Channels.IHttpCookieContainerManager = Me.InnerChannel.GetProperty(Of System.ServiceModel.Channels.IHttpCookieContainerManager)
                If (Not (cookieContainerManager) Is Nothing) Then
                    Return cookieContainerManager.CookieContainer
                Else
                    Return Nothing
                End If
            End Get
            Set
                Dim cookieContainerManager As System.ServiceModel.Channels.IHttpCookieContainerManager = Me.InnerChannel.GetProperty(Of System.ServiceModel.Channels.IHttpCookieContainerManager)
                If (Not (cookieContainerManager) Is Nothing) Then
                    cookieContainerManager.CookieContainer = value
                Else
                    Throw New System.InvalidOperationException("Unable to set the CookieContainer. Please make sure the binding contains an HttpCookie"& _ 
                            "ContainerBindingElement.")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised once per ...Async call when it finishes, and only if a handler is attached at
        ''' that moment.
        ''' </summary>
        Public Event GetFilesCompleted As System.EventHandler(Of GetFilesCompletedEventArgs)
        
        Public Event GetMapCompleted As System.EventHandler(Of GetMapCompletedEventArgs)
        
        Public Event OpenCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        Public Event CloseCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        ''' <summary>
        ''' The Begin/End pairs forward straight to the channel. Callers using them must pass the
        ''' returned IAsyncResult to EndGetFiles to obtain the reply or the call's exception.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetFiles(ByVal files As System.Collections.ObjectModel.ObservableCollection(Of Object), ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements Palette.DirectoryServiceReference.IDirectoryService.BeginGetFiles
            Return MyBase.Channel.BeginGetFiles(files, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetFiles(ByVal result As System.IAsyncResult) As System.Collections.ObjectModel.ObservableCollection(Of String) Implements Palette.DirectoryServiceReference.IDirectoryService.EndGetFiles
            Return MyBase.Channel.EndGetFiles(result)
        End Function
        
        ''' <summary>
        ''' Begin delegate for InvokeAsync: unpacks the one-element argument array built in
        ''' GetFilesAsync and starts the call through the interface, which routes to BeginGetFiles
        ''' above.
        ''' </summary>
        Private Function OnBeginGetFiles(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim files As System.Collections.ObjectModel.ObservableCollection(Of Object) = CType(inValues(0),System.Collections.ObjectModel.ObservableCollection(Of Object))
            Return CType(Me,Palette.DirectoryServiceReference.IDirectoryService).BeginGetFiles(files, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End delegate: wraps the reply in a one-element array so it lands at results(0) in
        ''' GetFilesCompletedEventArgs. An exception thrown here reaches handlers as the event's
        ''' Error.
        ''' </summary>
        Private Function OnEndGetFiles(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As System.Collections.ObjectModel.ObservableCollection(Of String) = CType(Me,Palette.DirectoryServiceReference.IDirectoryService).EndGetFiles(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Completion callback: with no handler attached the reply is dropped; otherwise the
        ''' ClientBase result is copied into the typed event args.
        ''' </summary>
        Private Sub OnGetFilesCompleted(ByVal state As Object)
            ' GetFilesCompletedEvent is the event's implicit backing delegate, which is Nothing
            ' when no handler is attached.
            If (Not (Me.GetFilesCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of Palette.DirectoryServiceReference.IDirectoryService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of Palette.DirectoryServiceReference.IDirectoryService).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetFilesCompleted(Me, New GetFilesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetFilesAsync(ByVal files As System.Collections.ObjectModel.ObservableCollection(Of Object))
            Me.GetFilesAsync(files, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState comes back as UserState in the event args, letting one handler tell
        ''' overlapping calls apart; the single-argument overload passes Nothing.
        ''' </summary>
        Public Overloads Sub GetFilesAsync(ByVal files As System.Collections.ObjectModel.ObservableCollection(Of Object), ByVal userState As Object)
            If (Me.onBeginGetFilesDelegate Is Nothing) Then
                Me.onBeginGetFilesDelegate = AddressOf Me.OnBeginGetFiles
            End If
            If (Me.onEndGetFilesDelegate Is Nothing) Then
                Me.onEndGetFilesDelegate = AddressOf Me.OnEndGetFiles
            End If
            If (Me.onGetFilesCompletedDelegate Is Nothing) Then
                Me.onGetFilesCompletedDelegate = AddressOf Me.OnGetFilesCompleted
            End If
            ' The files collection is wrapped in an Object array because InvokeAsync passes
            ' arguments untyped to OnBeginGetFiles.
            MyBase.InvokeAsync(Me.onBeginGetFilesDelegate, New Object() {files}, Me.onEndGetFilesDelegate, Me.onGetFilesCompletedDelegate, userState)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetMap(ByVal fileName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements Palette.DirectoryServiceReference.IDirectoryService.BeginGetMap
            Return MyBase.Channel.BeginGetMap(fileName, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetMap(ByVal result As System.IAsyncResult) As String Implements Palette.DirectoryServiceReference.IDirectoryService.EndGetMap
            Return MyBase.Channel.EndGetMap(result)
        End Function
        
        ''' <summary>
        ''' Reads fileName from index 0 of the array built in GetMapAsync; the index and the cast
        ''' must stay in step with that array.
        ''' </summary>
        Private Function OnBeginGetMap(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim fileName As String = CType(inValues(0),String)
            Return CType(Me,Palette.DirectoryServiceReference.IDirectoryService).BeginGetMap(fileName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Packs the map string at index 0, where GetMapCompletedEventArgs.Result reads it.
        ''' </summary>
        Private Function OnEndGetMap(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = CType(Me,Palette.DirectoryServiceReference.IDirectoryService).EndGetMap(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' With no GetMapCompleted handler attached, the reply and any error are discarded.
        ''' </summary>
        Private Sub OnGetMapCompleted(ByVal state As Object)
            If (Not (Me.GetMapCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of Palette.DirectoryServiceReference.IDirectoryService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of Palette.DirectoryServiceReference.IDirectoryService).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetMapCompleted(Me, New GetMapCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetMapAsync(ByVal fileName As String)
            Me.GetMapAsync(fileName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same flow as GetFilesAsync: cache the delegates, then hand a one-element argument array
        ''' to InvokeAsync, ending in GetMapCompleted.
        ''' </summary>
        Public Overloads Sub GetMapAsync(ByVal fileName As String, ByVal userState As Object)
            If (Me.onBeginGetMapDelegate Is Nothing) Then
                Me.onBeginGetMapDelegate = AddressOf Me.OnBeginGetMap
            End If
            If (Me.onEndGetMapDelegate Is Nothing) Then
                Me.onEndGetMapDelegate = AddressOf Me.OnEndGetMap
            End If
            If (Me.onGetMapCompletedDelegate Is Nothing) Then
                Me.onGetMapCompletedDelegate = AddressOf Me.OnGetMapCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetMapDelegate, New Object() {fileName}, Me.onEndGetMapDelegate, Me.onGetMapCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Opening takes no arguments, so inValues is ignored and the client opens through its
        ''' ICommunicationObject implementation.
        ''' </summary>
        Private Function OnBeginOpen(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return CType(Me,System.ServiceModel.ICommunicationObject).BeginOpen(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns Nothing because opening yields no value; OnOpenCompleted reads only Error,
        ''' Cancelled and UserState.
        ''' </summary>
        Private Function OnEndOpen(ByVal result As System.IAsyncResult) As Object()
            CType(Me,System.ServiceModel.ICommunicationObject).EndOpen(result)
            Return Nothing
        End Function
        
        Private Sub OnOpenCompleted(ByVal state As Object)
            If (Not (Me.OpenCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of Palette.DirectoryServiceReference.IDirectoryService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of Palette.DirectoryServiceReference.IDirectoryService).InvokeAsyncCompletedEventArgs)
                RaiseEvent OpenCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub OpenAsync()
            Me.OpenAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Passes Nothing as the argument array, since OnBeginOpen takes none.
        ''' </summary>
        Public Overloads Sub OpenAsync(ByVal userState As Object)
            If (Me.onBeginOpenDelegate Is Nothing) Then
                Me.onBeginOpenDelegate = AddressOf Me.OnBeginOpen
            End If
            If (Me.onEndOpenDelegate Is Nothing) Then
                Me.onEndOpenDelegate = AddressOf Me.OnEndOpen
            End If
            If (Me.onOpenCompletedDelegate Is Nothing) Then
                Me.onOpenCompletedDelegate = AddressOf Me.OnOpenCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginOpenDelegate, Nothing, Me.onEndOpenDelegate, Me.onOpenCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Closes the client asynchronously through ICommunicationObject; arguments are ignored, as
        ''' they are for opening.
        ''' </summary>
        Private Function OnBeginClose(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return CType(Me,System.ServiceModel.ICommunicationObject).BeginClose(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns Nothing for the same reason as OnEndOpen.
        ''' </summary>
        Private Function OnEndClose(ByVal result As System.IAsyncResult) As Object()
            CType(Me,System.ServiceModel.ICommunicationObject).EndClose(result)
            Return Nothing
        End Function
        
        Private Sub OnCloseCompleted(ByVal state As Object)
            If (Not (Me.CloseCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of Palette.DirectoryServiceReference.IDirectoryService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of Palette.DirectoryServiceReference.IDirectoryService).InvokeAsyncCompletedEventArgs)
                RaiseEvent CloseCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub CloseAsync()
            Me.CloseAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Mirrors OpenAsync; CloseCompleted reports through Error if closing failed.
        ''' </summary>
        Public Overloads Sub CloseAsync(ByVal userState As Object)
            If (Me.onBeginCloseDelegate Is Nothing) Then
                Me.onBeginCloseDelegate = AddressOf Me.OnBeginClose
            End If
            If (Me.onEndCloseDelegate Is Nothing) Then
                Me.onEndCloseDelegate = AddressOf Me.OnEndClose
            End If
            If (Me.onCloseCompletedDelegate Is Nothing) Then
                Me.onCloseCompletedDelegate = AddressOf Me.OnCloseCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginCloseDelegate, Nothing, Me.onEndCloseDelegate, Me.onCloseCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' ClientBase calls this to build the Channel used by the Begin/End methods. Returning the
        ''' nested channel class is what sends each call by operation name.
        ''' </summary>
        Protected Overrides Function CreateChannel() As Palette.DirectoryServiceReference.IDirectoryService
            Return New DirectoryServiceClientChannel(Me)
        End Function
        
        ''' <summary>
        ''' Typed channel that turns each contract method into a ChannelBase BeginInvoke/EndInvoke
        ''' call keyed by operation name. The names must match the service's operations.
        ''' </summary>
        Private Class DirectoryServiceClientChannel
            Inherits System.ServiceModel.ClientBase(Of Palette.DirectoryServiceReference.IDirectoryService).ChannelBase(Of Palette.DirectoryServiceReference.IDirectoryService)
            Implements Palette.DirectoryServiceReference.IDirectoryService
            
            Public Sub New(ByVal client As System.ServiceModel.ClientBase(Of Palette.DirectoryServiceReference.IDirectoryService))
                MyBase.New(client)
            End Sub
            
            Public Function BeginGetFiles(ByVal files As System.Collections.ObjectModel.ObservableCollection(Of Object), ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements Palette.DirectoryServiceReference.IDirectoryService.BeginGetFiles
                ' Dim _args(0) makes a one-element array, because VB takes the upper bound, and it
                ' holds the request's single parameter.
                Dim _args(0) As Object
                _args(0) = files
                ' GetFiles names the operation; the Begin/End prefixes belong only to the
                ' client-side pattern.
                Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetFiles", _args, callback, asyncState)
                Return _result
            End Function
            
            Public Function EndGetFiles(ByVal result As System.IAsyncResult) As System.Collections.ObjectModel.ObservableCollection(Of String) Implements Palette.DirectoryServiceReference.IDirectoryService.EndGetFiles
                ' Dim _args(-1) is an empty array, because the operation has no out or ByRef
                ' parameters for EndInvoke to fill.
                Dim _args(-1) As Object
                ' EndInvoke returns the reply as Object, or throws the fault or transport error
                ' from the call; the CType turns the reply into the contract's collection type.
                Dim _result As System.Collections.ObjectModel.ObservableCollection(Of String) = CType(MyBase.EndInvoke("GetFiles", _args, result),System.Collections.ObjectModel.ObservableCollection(Of String))
                Return _result
            End Function
            
            ''' <summary>
            ''' Same request shape as BeginGetFiles, with the file name as the only parameter.
            ''' </summary>
            Public Function BeginGetMap(ByVal fileName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements Palette.DirectoryServiceReference.IDirectoryService.BeginGetMap
                Dim _args(0) As Object
                _args(0) = fileName
                Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetMap", _args, callback, asyncState)
                Return _result
            End Function
            
            Public Function EndGetMap(ByVal result As System.IAsyncResult) As String Implements Palette.DirectoryServiceReference.IDirectoryService.EndGetMap
                Dim _args(-1) As Object
                ' The reply is cast to String; EndInvoke rethrows any failure of the call here.
                Dim _result As String = CType(MyBase.EndInvoke("GetMap", _args, result),String)
                Return _result
            End Function
        End Class
        
    End Class
End Namespace
