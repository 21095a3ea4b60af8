''' <summary>What the page does, driven through the host stand-in as the start runs it.</summary>
Public Class PageTests
    <Fact>
    Sub StartShowsMainPageWithLoadingBarAndEmptyPalette()
        ' No service is opened here, so this checks the page straight after start: the loading bar
        ' must be visible, and the list and map view must already be laid out before any data
        ' arrives.
        Dim page As Palette.MainPage = StartPage()
        Assert.Equal(Visibility.Visible, DirectCast(page.FindName("loadingBar"), UIElement).Visibility)
        ' The screen text must show the list box at the origin, 200 by 600, with the map view on
        ' the very next line, so this checks both the list's box and the order of the two
        ' controls.
        Assert.Contains("ListBox lbCountries (0,0 200x600)" & vbLf & "MapView mapView", Silverlight.Host.Screen())
        Assert.Contains("text=""Loading the map...""", Silverlight.Host.Screen())
    End Sub

    <Fact>
    Sub MapLoadsFromTheServiceAndFillsThePalette()
        ' The Using closes the host at the end, so the next test starts with no service listening.
        Using OpenService()
            ' StartLoadedPage returns only once the list holds four items and the map view two
            ' layers, so every check below sees a finished load.
            Dim page As Palette.MainPage = StartLoadedPage()
            Assert.Equal(Visibility.Collapsed, DirectCast(page.FindName("loadingBar"), UIElement).Visibility)
            Dim layers As List(Of Object) = DirectCast(page.FindName("mapView"), MapView).Layers
            Dim map As MindFusion.Mapping.Map = DirectCast(layers(0), MapLayer).Map
            Assert.Equal(5, map.Shapes.Count)
            ' The map's bounding box must match these four values in XMin, YMin, XMax, YMax order.
            Assert.Equal({-125, 23, -67, 48}, {map.BoundingBox.XMin, map.BoundingBox.YMin, map.BoundingBox.XMax, map.BoundingBox.YMax})
            Assert.IsType(Of DecorationLayer)(layers(1))
            Dim items As Palette.CustomItem() = DirectCast(page.FindName("lbCountries"), ListBox).Items.Cast(Of Palette.CustomItem)().ToArray()
            ' The palette items must appear in exactly this order, and the fourth, Warehouse, must
            ' point at its image in the Palette assembly's Images folder.
            Assert.Equal({"Agency", "Factory", "Office", "Warehouse"}, items.Select(Function(i) i.Text))
            Assert.Equal("/Palette;component/Images/Warehouse.png", items(3).ImagePath.OriginalString)
            Assert.DoesNotContain("(missing)", Silverlight.Host.Screen())
        End Using
    End Sub

    <Fact>
    Sub WithNoServiceTheLoadingBarStaysAndThePaletteStaysEmpty()
        Dim page As Palette.MainPage = StartPage()
        ' With nothing listening, the page gets a fixed two seconds for any completion to arrive,
        ' and it must still show the loading bar and an empty list afterwards.
        Threading.Thread.Sleep(2000)
        Assert.Equal(Visibility.Visible, DirectCast(page.FindName("loadingBar"), UIElement).Visibility)
        Assert.Empty(DirectCast(page.FindName("lbCountries"), ListBox).Items)
        Assert.True(Silverlight.Host.Send(""))
    End Sub

    <Fact>
    Sub GetFilesWithAnErrorOrAnotherCountLoadsNothingAndThrows()
        ' The completion handler is called directly with hand-built event args, so no service is
        ' involved.
        Dim page As Palette.MainPage = StartPage()
        Dim file As String = Convert.ToBase64String(IO.File.ReadAllBytes("Maps/United States of America.shp"))
        Dim database As String = Convert.ToBase64String(IO.File.ReadAllBytes("Maps/United States of America.dbf"))
        Dim mapView As MapView = page.FindName("mapView")
        ' A bare layer is added first so the check below can show that neither failing call gave
        ' it a map.
        mapView.Layers.Add(New MapLayer())
        ' Args that carry an error must make the handler throw that fault, and three strings where
        ' the handler expects two must make it throw InvalidOperationException.
        Assert.Throws(Of FaultException)(Sub() page.proxy_GetFilesCompleted(Nothing, New GetFilesCompletedEventArgs({New ObservableCollection(Of String)({file, database})}, New FaultException("refused"), False, Nothing)))
        Assert.Throws(Of InvalidOperationException)(Sub() page.proxy_GetFilesCompleted(Nothing, New GetFilesCompletedEventArgs({New ObservableCollection(Of String)({file, database, file})}, Nothing, False, Nothing)))
        ' After both failures the added layer still has no map, and no decoration layer was added.
        Assert.Null(DirectCast(mapView.Layers(0), MapLayer).Map)
        Assert.Single(mapView.Layers)
    End Sub

    <Fact>
    Sub PressingAnItemShowsItsImageCentredAndMovingMovesItByEachStep()
        Using OpenService()
            Dim test As Image = StartLoadedPage().FindName("test")
            ' A press at 100,100 picks Office and shows the 40 by 40 preview at half opacity,
            ' centred on the pointer: 100 - 40 / 2 = 80 for both left and top.
            Silverlight.Host.Send("down 100 100")
            Assert.Equal({Visibility.Visible, 40, 40, 0.5}, {test.Visibility, test.Width, test.Height, test.Opacity})
            Assert.Equal({80, 80}, {Canvas.GetLeft(test), Canvas.GetTop(test)})
            Assert.Equal("/Palette;component/Images/Office.png", DirectCast(test.Source, Media.Imaging.BitmapImage).UriSource.OriginalString)
            ' The move shifts the preview by the same +10 and -5 as the pointer, from 80,80 to
            ' 90,75.
            Silverlight.Host.Send("move 110 95")
            Assert.Equal({90, 75}, {Canvas.GetLeft(test), Canvas.GetTop(test)})
        End Using
    End Sub

    <Fact>
    Sub DroppingOnAStateAddsALabelledIconAndElsewhereNone()
        Using OpenService()
            Dim page As Palette.MainPage = StartLoadedPage()
            Dim test As Image = page.FindName("test")
            Dim decorations As List(Of DecorationImage) = DirectCast(DirectCast(page.FindName("mapView"), MapView).Layers(1), DecorationLayer).Decorations
            ' Each entry is a press, then a release, split on "|". A press at y 100 picks Office
            ' and one at y 20 picks Agency, and only the first and last releases land on a state,
            ' so exactly two decorations result.
            For Each drop As String In {"down 50 100|up 458 408", "down 50 20|up 700 550", "down 50 20|up 50 300", "down 50 20|up 230 200"}
                Array.ForEach(drop.Split("|"c), Function(line) Silverlight.Host.Send(line))
                ' After every release, whether it hits a state or not, the preview must be hidden
                ' again.
                Assert.Equal(Visibility.Collapsed, test.Visibility)
            Next
            Assert.Equal({"Office in Texas", "Agency in California"}, decorations.Select(Function(d) d.Label))
            Assert.Equal({20, 20}, {decorations(0).Width, decorations(0).Height})
            ' The first icon is 20 by 20 and placed in map coordinates, with X rounded to two
            ' places for the comparison.
            Assert.Equal({-100.06, 31}, {Math.Round(decorations(0).X, 2), decorations(0).Y})
        End Using
    End Sub

    <Fact>
    Sub BeforeTheMapFilesLoadReleasingOverTheListOrDroppingOnTheMapAddsNothing()
        ' Standard error is captured so the test can check that no "out of range" message was
        ' written.
        Dim errors As New IO.StringWriter()
        Console.SetError(errors)
        Dim page As Palette.MainPage = StartPage()
        Silverlight.Host.Send("up 50 300")
        ' Only the map-name completion is delivered by hand and the files are never fetched, so
        ' the map data stays absent for the gestures below.
        page.proxy_GetMapCompleted(Nothing, New GetMapCompletedEventArgs({"United States of America.shp"}, Nothing, False, Nothing))
        For Each line As String In {"up 50 300", "down 50 100", "up 458 408"}
            Assert.True(Silverlight.Host.Send(line))
        Next
        ' Releases over the list and a drop on the map must all be ignored: the map view keeps its
        ' one layer and the preview stays hidden.
        Assert.Single(DirectCast(page.FindName("mapView"), MapView).Layers)
        Assert.Equal(Visibility.Collapsed, DirectCast(page.FindName("test"), UIElement).Visibility)
        Assert.DoesNotContain("out of range", errors.ToString())
    End Sub

    <Fact>
    Sub AnEscapingExceptionIsHandledAndReportedToThePage()
        Dim errors As New IO.StringWriter()
        Console.SetError(errors)
        StartPage()
        ' An exception is queued on the dispatcher, and the following Send lets the host run it.
        Deployment.Current.Dispatcher.BeginInvoke(New Action(Sub() Throw New InvalidOperationException("a ""quoted""" & vbCrLf & "line")))
        Assert.True(Silverlight.Host.Send(""))
        ' The report is written as a script throw line, with double quotes turned into single
        ' quotes and the line break escaped as \n.
        Assert.StartsWith("throw new Error(""Unhandled Error in Silverlight Application a 'quoted'\nline", errors.ToString())
        Assert.EndsWith(""");" & Environment.NewLine, errors.ToString())
    End Sub
End Class
