' Stand-in for the map control library Palette uses: only the members MainPage calls. Shape and
' database files are read by NetTopologySuite.IO.Esri.Shapefile; point-in-shape tests are
' NetTopologySuite's. It draws nothing: the host's text screen shows what the view holds.

Namespace MindFusion.Mapping
    Public Structure Point
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Property X As Double
        Public Property Y As Double
    End Structure

    Public Structure Rect
        Public Property XMin As Double
        Public Property YMin As Double
        Public Property XMax As Double
        Public Property YMax As Double
    End Structure

    Public Class Shape
        Friend Geometry As NetTopologySuite.Geometries.Geometry

        ''' <summary>The shape's row of the database file.</summary>
        Public Property DatabaseRow As NetTopologySuite.Features.IAttributesTable
    End Class

    Public Class Map
        Public ReadOnly Property Shapes As New List(Of Shape)
        Public Property BoundingBox As Rect

        ''' <summary>Reads the shapes and their rows; the bounding box becomes the shapes' extent.</summary>
        Public Sub LoadFromStream(shapeStream As IO.Stream, databaseStream As IO.Stream, labelField As String)
            For Each feature As NetTopologySuite.Features.IFeature In NetTopologySuite.IO.Esri.Shapefile.ReadAllFeatures(shapeStream, databaseStream)
                Shapes.Add(New Shape With {.Geometry = feature.Geometry, .DatabaseRow = feature.Attributes})
            Next
            Dim extent As New NetTopologySuite.Geometries.Envelope()
            Shapes.ForEach(Sub(s) extent.ExpandToInclude(s.Geometry.EnvelopeInternal))
            BoundingBox = New Rect With {.XMin = extent.MinX, .YMin = extent.MinY, .XMax = extent.MaxX, .YMax = extent.MaxY}
        End Sub

        ''' <summary>The shape that contains the point, or Nothing.</summary>
        Public Function HitTest(point As Point) As Shape
            Dim location As New NetTopologySuite.Geometries.Point(point.X, point.Y)
            Return Shapes.FirstOrDefault(Function(s) s.Geometry.Contains(location))
        End Function
    End Class
End Namespace

Namespace MindFusion.Mapping.Silverlight
    Public Class MapLayer
        Public Property Map As Map
        Public Property LabelField As String
    End Class

    Public Class DecorationLayer
        Public Sub New(bounds As Rect)
            Me.Bounds = bounds
        End Sub

        Public ReadOnly Property Bounds As Rect
        Public ReadOnly Property Decorations As New List(Of DecorationImage)
    End Class

    Public Class DecorationImage
        ''' <summary>An image of the given size placed at the map point (x, y); y comes first.</summary>
        Public Sub New(image As System.Windows.Media.ImageSource, width As Double, height As Double, y As Double, x As Double)
            Me.Image = image
            Me.Width = width
            Me.Height = height
            Me.Y = y
            Me.X = x
        End Sub

        Public ReadOnly Property Image As System.Windows.Media.ImageSource
        Public ReadOnly Property Width As Double
        Public ReadOnly Property Height As Double
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public Property Label As String
    End Class

    Public Class MapView
        Inherits Control

        ''' <summary>Map layers and decoration layers, drawn in this order.</summary>
        Public ReadOnly Property Layers As New List(Of Object)

        ''' <summary>Turns a point in view pixels into a map point by the view's box and the first layer's bounding box; y grows upwards.</summary>
        Public Function ClientToMap(point As System.Windows.Point) As Point
            Dim box As Rect = DirectCast(Layers(0), MapLayer).Map.BoundingBox
            Dim view As System.Windows.Rect = HostBox
            Return New Point(box.XMin + point.X / view.Width * (box.XMax - box.XMin), box.YMax - point.Y / view.Height * (box.YMax - box.YMin))
        End Function

        Public Overrides Function Shows() As String
            Dim text As String = $" layers={Layers.Count}"
            For Each map As Map In Layers.ToArray().OfType(Of MapLayer)().Select(Function(l) l.Map).Where(Function(m) m IsNot Nothing)
                text &= FormattableString.Invariant($" shapes={map.Shapes.Count} box=({map.BoundingBox.XMin},{map.BoundingBox.YMin})-({map.BoundingBox.XMax},{map.BoundingBox.YMax})")
            Next
            For Each d As DecorationImage In Layers.ToArray().OfType(Of DecorationLayer)().SelectMany(Function(l) l.Decorations.ToArray())
                text &= FormattableString.Invariant($" [{d.Label} at ({d.X:0.##},{d.Y:0.##}) {d.Width}x{d.Height} {d.Image}]")
            Next
            Return text & MyBase.Shows()
        End Function
    End Class
End Namespace
