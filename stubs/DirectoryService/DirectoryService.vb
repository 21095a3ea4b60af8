' Replacement for Palette's DirectoryService web service: a console program hosting a WCF service
' (basicHttpBinding, the address in App.config) that serves the map files of its Maps/ folder.

<ServiceContract(Namespace:="http://tempuri.org/")>
Public Interface IDirectoryService
    <OperationContract>
    Function GetFiles(files As ObservableCollection(Of Object)) As ObservableCollection(Of String)

    <OperationContract>
    Function GetMap(fileName As String) As String
End Interface

Public Class DirectoryService
    Implements IDirectoryService

    Private Shared Function MapPath(fileName As Object) As String
        Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Maps", CStr(fileName))
        If Not IO.File.Exists(path) Then Throw New FaultException("No map file named " & CStr(fileName))
        Return path
    End Function

    ''' <summary>Answers each named file's bytes in base64, in the order asked.</summary>
    Public Function GetFiles(files As ObservableCollection(Of Object)) As ObservableCollection(Of String) Implements IDirectoryService.GetFiles
        Return New ObservableCollection(Of String)(files.Select(Function(name) Convert.ToBase64String(IO.File.ReadAllBytes(MapPath(name)))))
    End Function

    ''' <summary>Answers the name of the map file when it is held.</summary>
    Public Function GetMap(fileName As String) As String Implements IDirectoryService.GetMap
        MapPath(fileName)
        Return fileName
    End Function

    Public Shared Sub Main()
        Using host As New ServiceHost(GetType(DirectoryService))
            host.Open()
            Console.WriteLine("DirectoryService at " & host.Description.Endpoints(0).Address.ToString() & "; end of input or Ctrl+C stops it")
            Do While Console.ReadLine() IsNot Nothing
            Loop
        End Using
    End Sub
End Class
