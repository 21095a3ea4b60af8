Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports MindFusion.Mapping.Silverlight

Namespace Palette
Partial Public Class MainPage
    Inherits UserControl

    Dim WithEvents storyboard As New Storyboard
    Dim WithEvents item As New CustomItem
    Dim WithEvents item2 As New CustomItem
    Dim WithEvents item3 As New CustomItem
    Dim WithEvents item4 As New CustomItem
    Dim WithEvents proxy As New DirectoryServiceReference.DirectoryServiceClient
    Dim draggedItem As CustomItem
    Dim dragging As Boolean = False
    Dim mouse As New Point
    Dim dragCursor As Cursor = Cursors.Arrow

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub UserControlLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Loading continues in GetMapCompleted, which receives the shape file name.
        proxy.GetMapAsync("United States of America.shp")

    End Sub


    Public Sub proxy_GetMapCompleted(ByVal sender As Object, ByVal e As DirectoryServiceReference.GetMapCompletedEventArgs) Handles proxy.GetMapCompleted

        ' Check if an error has occured while calling this web service.
        If (e.Error IsNot Nothing) Then
            ' On error the loading bar stays visible and no palette items are added.
            Return
        End If

        ' Hide the loading animation.
        loadingBar.Visibility = System.Windows.Visibility.Collapsed

        ' Get the file names.
        Dim databaseFileName As String = e.Result.Replace(".shp", ".dbf")

        ' Create a layer to render the world elements.
        Dim worldLayer As New MapLayer
        ' This layer must be added first: LoadMap and the drop handler read it as Layers(0).
        mapView.Layers.Add(worldLayer)

        ' Request the files.
        Dim args As New ObservableCollection(Of Object)
        ' Order matters: GetFilesCompleted reads Result(0) as the shape file and Result(1) as the
        ' database.
        args.Add(e.Result)
        args.Add(databaseFileName)
        proxy.GetFilesAsync(args)

        item.Text = "Agency"
        item.ImagePath = New Uri("/Palette;component/Images/Agency.png", UriKind.Relative)

        item2.Text = "Factory"
        item2.ImagePath = New Uri("/Palette;component/Images/Factory.png", UriKind.Relative)

        item3.Text = "Office"
        item3.ImagePath = New Uri("/Palette;component/Images/Office.png", UriKind.Relative)

        item4.Text = "Warehouse"
        item4.ImagePath = New Uri("/Palette;component/Images/Warehouse.png", UriKind.Relative)

        ' The palette is filled only after the map name arrives, so nothing can be dragged before
        ' then.
        lbCountries.Items.Add(item)
        lbCountries.Items.Add(item2)
        lbCountries.Items.Add(item3)
        lbCountries.Items.Add(item4)

    End Sub

    Public Sub proxy_GetFilesCompleted(ByVal sender As Object, ByVal e As DirectoryServiceReference.GetFilesCompletedEventArgs) Handles proxy.GetFilesCompleted

        ' A failure escapes to the application's UnhandledException handler, which reports it.
        If (e.Error IsNot Nothing) Then
            Throw e.Error
        End If

        ' Exactly two base64 strings are expected; any other count stops loading with an error.
        If (e.Result.Count <> 2) Then
            Throw New InvalidOperationException("Expected two files, received " & e.Result.Count & ".")
        End If

        Dim map As Byte() = Convert.FromBase64String(e.Result(0))
        Dim mapFile As New IO.MemoryStream(map)
        mapFile.Flush()
        ' Rewinds to the first byte so the map loader reads the whole file.
        mapFile.Seek(0, IO.SeekOrigin.Begin)


        Dim database As Byte() = Convert.FromBase64String(e.Result(1))
        Dim databaseFile As New IO.MemoryStream(database)
        databaseFile.Flush()
        databaseFile.Seek(0, IO.SeekOrigin.Begin)

        LoadMap(mapFile, databaseFile)

    End Sub
    Public Sub LoadMap(ByVal mapStream As System.IO.Stream, ByVal databaseStream As System.IO.Stream)

        Dim worldLayer As MapLayer = mapView.Layers(0)

        ' Create a new map.
        Dim myMap As New MindFusion.Mapping.Map

        ' Load the data from the stream.
        myMap.LoadFromStream(mapStream, databaseStream, worldLayer.LabelField)

        ' Assign the map to the layer
        worldLayer.Map = myMap

        Me.RefreshUI(worldLayer)

    End Sub
    Public Sub RefreshUI(ByVal layer As MapLayer)

        Dim bbox As MindFusion.Mapping.Rect = layer.Map.BoundingBox
        ' Three edges of the box are overridden; XMax keeps the value loaded from the map.
        bbox.XMin = -125
        bbox.YMin = 23
        bbox.YMax = 48
        layer.Map.BoundingBox = bbox


        ' Add the decoration layer.
        Dim iconLayer As New DecorationLayer(layer.Map.BoundingBox)
        ' Added second, so the drop handler finds it as Layers(1).
        mapView.Layers.Add(iconLayer)

    End Sub

    ''' <summary>
    ''' One handler serves all four palette items; sender tells which one was pressed.
    ''' </summary>
    Private Sub item_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles item4.MouseLeftButtonDown, item3.MouseLeftButtonDown, item2.MouseLeftButtonDown, item.MouseLeftButtonDown


        draggedItem = TryCast(sender, CustomItem)
        If (draggedItem Is Nothing) Then
            Return
        End If

        dragging = True

        ' Capturing on the list keeps MouseMove and MouseLeftButtonUp arriving while the pointer
        ' is over the map.
        lbCountries.CaptureMouse()
        dragCursor = Cursors.Hand

        ' Kept in ddplane coordinates; MouseMove measures each step from this point.
        mouse = e.GetPosition(Me.ddplane)

        test.Width = 40
        test.Height = 40
        test.Source = New BitmapImage With {.UriSource = draggedItem.ImagePath}

        ' Centres the 40x40 image on the pointer, e.g. pointer (100,60) gives left 80, top 40.
        Canvas.SetLeft(test, mouse.X - test.Width / 2)
        Canvas.SetTop(test, mouse.Y - test.Height / 2)

        test.Opacity = 0.5
        test.Visibility = Windows.Visibility.Visible


    End Sub

    Private Sub lbCountries_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)

        If (dragging) Then

            lbCountries.ReleaseMouseCapture()
            dragging = False

            Dim animation As New DoubleAnimation
            animation.[To] = 0

            animation.Duration = TimeSpan.FromSeconds(0.25)

            Storyboard.SetTarget(animation, test)
            Storyboard.SetTargetProperty(animation, New PropertyPath("Opacity"))

            storyboard = New Storyboard
            storyboard.Children.Add(animation)
            storyboard.Begin()



            Dim elements As List(Of UIElement) = TryCast(VisualTreeHelper.FindElementsInHostCoordinates(e.GetPosition(Me.LayoutRoot), Me.LayoutRoot), List(Of UIElement))

            ' The drag image and ddplane lie under the pointer, so they are removed before looking
            ' for the map view.
            If (elements.Contains(test)) Then
                elements.Remove(test)
            End If

            ' Do not check if the map view has turn into the selection rectangle.
            If (elements.Contains(ddplane)) Then
                elements.Remove(ddplane)
            End If

            ' Check if the map view has been clicked once its files have loaded (the icon layer is
            ' added last).
            If (elements.Contains(mapView) AndAlso mapView.Layers.Count > 1) Then

                ' Get the map layer.
                Dim shapeLayer As MapLayer = TryCast(mapView.Layers(0), MapLayer)
                Dim iconLayer As DecorationLayer = TryCast(mapView.Layers(1), DecorationLayer)

                ' Get the mouse position relative to the map view.
                Dim mousePosition As Point = e.GetPosition(mapView)
                ' Converts view pixels to map coordinates for both the hit-test and the icon
                ' position.
                Dim mapPoint As MindFusion.Mapping.Point = mapView.ClientToMap(mousePosition)

                ' Perform a hit-test using the map layer.
                ' The hit-test will return a map element
                ' located at a given point (if an element exists).
                Dim element As MindFusion.Mapping.Shape = shapeLayer.Map.HitTest(mapPoint)

                ' A drop outside every shape adds no icon.
                If (element IsNot Nothing) Then

                    Dim iconImage As New BitmapImage
                    iconImage.UriSource = draggedItem.ImagePath

                    ' The icon is 20x20, and the position is passed Y first, then X.
                    Dim iconDeco As New DecorationImage(iconImage, 20, 20, mapPoint.Y, mapPoint.X)
                    ' The label combines the item text with the hit shape's NAME_1 column, e.g.
                    ' "Office in " followed by that value.
                    iconDeco.Label = draggedItem.Text & " in " & element.DatabaseRow.Item("NAME_1")
                    iconLayer.Decorations.Add(iconDeco)

                End If
            End If


            draggedItem = Nothing
            mapView.Focus()

        End If

    End Sub
    Public Sub storyboard_Completed() Handles storyboard.Completed
        test.Visibility = Windows.Visibility.Collapsed

    End Sub
    Private Sub lbCountries_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lbCountries.MouseMove

        If (dragging) Then

            Dim current As Point = e.GetPosition(ddplane)
            ' Calculate mouse displacement.
            Dim dx As Double = (current.X - mouse.X)
            Dim dy As Double = (current.Y - mouse.Y)
            ' Update position of shapes that are being dragged.

            Canvas.SetLeft(test, Canvas.GetLeft(test) + dx)
            ' The image moves by the step since the last event, keeping its offset to the pointer;
            ' e.g. (100,60) to (110,55) moves it +10 left, -5 top.
            Canvas.SetTop(test, Canvas.GetTop(test) + dy)
            ' Update mouse coordinates for next turn.
            mouse = current

        End If

    End Sub



End Class
End Namespace
