<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    ''' <summary>Opens the DirectoryService replacement in-process on the client's configured address.</summary>
    Function OpenService() As ServiceHost
        Dim service As New ServiceHost(GetType(DirectoryService), New DirectoryServiceClient().Endpoint.Address.Uri)
        service.AddServiceEndpoint(GetType(IDirectoryService), New BasicHttpBinding(), "")
        service.Open()
        Return service
    End Function

    ''' <summary>WCF completions come on pool threads, so results are awaited with a time-out.</summary>
    Sub WaitFor(condition As Func(Of Boolean))
        Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Do Until condition()
            If watch.Elapsed.TotalSeconds > 20 Then Throw New TimeoutException()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Starts the host with a new App, as the start does, and returns the root visual.</summary>
    Function StartPage() As Palette.MainPage
        Dim app As New Palette.App()
        Silverlight.Host.Start(app)
        Return app.RootVisual
    End Function

    Function StartLoadedPage() As Palette.MainPage
        Dim page As Palette.MainPage = StartPage()
        WaitFor(Function() DirectCast(page.FindName("lbCountries"), ListBox).Items.Count = 4 AndAlso DirectCast(page.FindName("mapView"), MapView).Layers.Count = 2)
        Return page
    End Function
End Module
