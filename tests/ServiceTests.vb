''' <summary>The proxy's calls for a caller and the DirectoryService replacement's answers.</summary>
Public Class ServiceTests
    <Fact>
    Sub AsyncCallsHandBackUserStateAndOpenCloseRaiseTheirEvents()
        Using OpenService()
            Dim client As New DirectoryServiceClient()
            ' Each handler stores its args from a pool thread, and WaitFor polls until the value
            ' appears.
            Dim opened As ComponentModel.AsyncCompletedEventArgs = Nothing, closed As ComponentModel.AsyncCompletedEventArgs = Nothing
            Dim map As GetMapCompletedEventArgs = Nothing
            Dim files As GetFilesCompletedEventArgs = Nothing
            AddHandler client.OpenCompleted, Sub(s, e) opened = e
            AddHandler client.GetMapCompleted, Sub(s, e) map = e
            AddHandler client.GetFilesCompleted, Sub(s, e) files = e
            AddHandler client.CloseCompleted, Sub(s, e) closed = e
            ' The user state passed to each async call must come back unchanged on its completed
            ' args.
            client.OpenAsync("open")
            WaitFor(Function() opened IsNot Nothing)
            Assert.Equal({"open", Nothing}, {opened.UserState, opened.Error})
            client.GetMapAsync("United States of America.shp", "map")
            WaitFor(Function() map IsNot Nothing)
            ' GetMap answers with the same name it was given.
            Assert.Equal({"map", "United States of America.shp"}, {map.UserState, map.Result})
            ' GetFiles returns the Base64 contents of each named file in the order it was asked
            ' for, .dbf and then .shp.
            client.GetFilesAsync(New ObservableCollection(Of Object)({"United States of America.dbf", "United States of America.shp"}), "files")
            WaitFor(Function() files IsNot Nothing)
            Assert.Equal("files", files.UserState)
            Assert.Equal({"dbf", "shp"}.Select(Function(ext) Convert.ToBase64String(IO.File.ReadAllBytes("Maps/United States of America." & ext))), files.Result)
            ' Reading the cookie container gives Nothing, and assigning one throws
            ' InvalidOperationException.
            Assert.Null(client.CookieContainer)
            Assert.Throws(Of InvalidOperationException)(Sub() client.CookieContainer = New Net.CookieContainer())
            client.CloseAsync("close")
            WaitFor(Function() closed IsNot Nothing)
            Assert.Equal({"close", Nothing}, {closed.UserState, closed.Error})
        End Using
    End Sub

    <Fact>
    Sub ANameTheServiceDoesNotHoldComesBackAsAnError()
        Using OpenService()
            Dim client As New DirectoryServiceClient()
            Dim map As GetMapCompletedEventArgs = Nothing
            Dim files As GetFilesCompletedEventArgs = Nothing
            AddHandler client.GetMapCompleted, Sub(s, e) map = e
            AddHandler client.GetFilesCompleted, Sub(s, e) files = e
            client.GetMapAsync("Atlantis.shp")
            ' One unknown name in the list is enough to fault the whole call, even though the
            ' other file exists.
            client.GetFilesAsync(New ObservableCollection(Of Object)({"United States of America.shp", "Atlantis.dbf"}))
            ' Both calls run at the same time, so the test waits until both have completed.
            WaitFor(Function() map IsNot Nothing AndAlso files IsNot Nothing)
            Assert.IsAssignableFrom(Of FaultException)(map.Error)
            ' For a faulted call, reading Result does not return the fault; it throws a
            ' TargetInvocationException.
            Assert.Throws(Of Reflection.TargetInvocationException)(Function() map.Result)
            Assert.IsAssignableFrom(Of FaultException)(files.Error)
        End Using
    End Sub
End Class
