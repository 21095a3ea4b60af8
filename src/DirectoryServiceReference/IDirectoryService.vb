' Declares the client-side contract for a remote directory service with two operations, GetFiles
' and GetMap. Each operation is split into a Begin/End pair: callers start a request, then pass
' the returned IAsyncResult to the End method to collect the reply.
Option Strict On
Option Explicit On


Namespace Palette.DirectoryServiceReference
    
    ''' <summary>
    ''' ConfigurationName is the contract name that client endpoint configuration must use for this
    ''' interface to be matched.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="DirectoryServiceReference.IDirectoryService")>  _
    Public Interface IDirectoryService
        
        ''' <summary>
        ''' AsyncPattern pairs this Begin method with EndGetFiles as one operation named GetFiles.
        ''' The known types let either collection type appear where the contract only declares
        ''' Object.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://tempuri.org/IDirectoryService/GetFiles", ReplyAction:="http://tempuri.org/IDirectoryService/GetFilesResponse"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Collections.ObjectModel.ObservableCollection(Of Object))),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Collections.ObjectModel.ObservableCollection(Of String)))>  _
        Function BeginGetFiles(ByVal files As System.Collections.ObjectModel.ObservableCollection(Of Object), ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' The End method carries no attribute of its own; it belongs to the operation declared on
        ''' BeginGetFiles.
        ''' </summary>
        Function EndGetFiles(ByVal result As System.IAsyncResult) As System.Collections.ObjectModel.ObservableCollection(Of String)
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://tempuri.org/IDirectoryService/GetMap", ReplyAction:="http://tempuri.org/IDirectoryService/GetMapResponse")>  _
        Function BeginGetMap(ByVal fileName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetMap(ByVal result As System.IAsyncResult) As String
    End Interface
End Namespace
