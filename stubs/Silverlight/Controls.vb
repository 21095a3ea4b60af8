' Stand-in for Silverlight's element classes (System.Windows, .Controls, .Input, .Media): only the
' members Palette and its views use. There is no layout and no drawing: an element's box is its
' parent's, moved by Margin and Canvas.Left/Top and sized by Width/Height where set; a ListBox or
' StackPanel stacks its children downwards.

Namespace System.Windows
    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Structure Point
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Property X As Double
        Public Property Y As Double
    End Structure

    Public Structure Rect
        Public Property X As Double
        Public Property Y As Double
        Public Property Width As Double
        Public Property Height As Double

        Public Function Contains(p As Point) As Boolean
            Return p.X >= X AndAlso p.X < X + Width AndAlso p.Y >= Y AndAlso p.Y < Y + Height
        End Function

        Public Overrides Function ToString() As String
            Return FormattableString.Invariant($"({X},{Y} {Width}x{Height})")
        End Function
    End Structure

    ''' <summary>Right and bottom margins move no box, so only Left and Top are kept.</summary>
    Public Structure Thickness
        Public Property Left As Double
        Public Property Top As Double
    End Structure

    Public Class PropertyPath
        Public Sub New(path As String)
            Me.Path = path
        End Sub

        Public ReadOnly Property Path As String
    End Class

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public Class UIElementCollection
        Inherits Collection(Of UIElement)

        Private ReadOnly owner As UIElement

        Friend Sub New(owner As UIElement)
            Me.owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As UIElement)
            item.ParentElement = owner
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class UIElement
        Friend ParentElement As UIElement
        Friend CanvasLeft, CanvasTop As Double

        Public Property Visibility As Visibility
        Public Property Opacity As Double = 1
        Public Property IsHitTestVisible As Boolean = True

        Public Event MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Public Event MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        Public Event MouseMove(sender As Object, e As MouseEventArgs)

        ''' <summary>
        ''' Capture is always taken and True returned, even from an element that already holds it,
        ''' whereas Silverlight can refuse capture and return false.
        ''' </summary>
        Public Function CaptureMouse() As Boolean
            Silverlight.Host.Captured = Me
            Return True
        End Function

        Public Sub ReleaseMouseCapture()
            If Silverlight.Host.Captured Is Me Then Silverlight.Host.Captured = Nothing
        End Sub

        Friend Sub RaiseMouse(kind As String, e As MouseButtonEventArgs)
            If kind = "down" Then RaiseEvent MouseLeftButtonDown(Me, e)
            If kind = "move" Then RaiseEvent MouseMove(Me, e)
            If kind = "up" Then RaiseEvent MouseLeftButtonUp(Me, e)
        End Sub

        Friend ReadOnly Property HitTestable As Boolean
            Get
                Return IsHitTestVisible AndAlso (ParentElement Is Nothing OrElse ParentElement.HitTestable)
            End Get
        End Property

        ''' <summary>The element's box in host pixels.</summary>
        Public Overridable ReadOnly Property HostBox As Rect
            Get
                Dim box As Rect = If(ParentElement Is Nothing, New Rect With {.Width = Silverlight.Host.Width, .Height = Silverlight.Host.Height}, ParentElement.SlotOf(Me))
                box.X += CanvasLeft
                box.Y += CanvasTop
                Return box
            End Get
        End Property

        Friend Overridable Function SlotOf(child As UIElement) As Rect
            Return HostBox
        End Function

        Friend Overridable Function VisualChildren() As UIElement()
            Return {}
        End Function

        ''' <summary>What the text screen shows of the element beside its type, name and box.</summary>
        Public Overridable Function Shows() As String
            Return If(Opacity <> 1, FormattableString.Invariant($" opacity={Opacity}"), "")
        End Function
    End Class

    Public Class FrameworkElement
        Inherits UIElement

        Friend ReadOnly Names As New Dictionary(Of String, Object)

        Public Property Name As String
        Public Property Width As Double = Double.NaN
        Public Property Height As Double = Double.NaN
        Public Property Margin As Thickness

        Public Event Loaded(sender As Object, e As RoutedEventArgs)

        Friend Sub OnLoaded()
            RaiseEvent Loaded(Me, New RoutedEventArgs())
        End Sub

        Public Function FindName(name As String) As Object
            Return If(Names.ContainsKey(name), Names(name), Nothing)
        End Function

        Public Overrides ReadOnly Property HostBox As Rect
            Get
                Dim box As Rect = MyBase.HostBox
                box.X += Margin.Left
                box.Y += Margin.Top
                box.Width = If(Double.IsNaN(Width), box.Width - Margin.Left, Width)
                box.Height = If(Double.IsNaN(Height), box.Height - Margin.Top, Height)
                Return box
            End Get
        End Property
    End Class

    Public Class VisualTreeHelper
        ''' <summary>The visible elements of subtree whose box holds the point, topmost first.</summary>
        Public Shared Function FindElementsInHostCoordinates(intersectingPoint As Point, subtree As UIElement) As IEnumerable(Of UIElement)
            Dim found As New List(Of UIElement)
            If subtree.Visibility <> Visibility.Visible Then Return found
            For Each child As UIElement In subtree.VisualChildren()
                found.InsertRange(0, FindElementsInHostCoordinates(intersectingPoint, child))
            Next
            If subtree.HostBox.Contains(intersectingPoint) Then found.Add(subtree)
            Return found
        End Function
    End Class
End Namespace

Namespace System.Windows.Controls
    Public Class Control
        Inherits FrameworkElement

        ''' <summary>
        ''' This always returns True and moves no focus, while Silverlight's Focus returns false
        ''' when the control cannot take focus.
        ''' </summary>
        Public Function Focus() As Boolean
            Return True
        End Function
    End Class

    Public Class UserControl
        Inherits Control

        Private child As UIElement

        Public Property Content As UIElement
            Get
                Return child
            End Get
            Set(value As UIElement)
                child = value
                ' Silverlight accepts a null Content, but this line reads value, so Nothing cannot
                ' be set here.
                value.ParentElement = Me
            End Set
        End Property

        Friend Overrides Function VisualChildren() As UIElement()
            Return If(child Is Nothing, {}, {child})
        End Function
    End Class

    Public Class Panel
        Inherits FrameworkElement

        Public Sub New()
            Children = New UIElementCollection(Me)
        End Sub

        Public ReadOnly Property Children As UIElementCollection

        Friend Overrides Function VisualChildren() As UIElement()
            Return Children.ToArray()
        End Function
    End Class

    Public Class Grid
        Inherits Panel
    End Class

    Public Class Canvas
        Inherits Panel

        Public Shared Sub SetLeft(element As UIElement, length As Double)
            element.CanvasLeft = length
        End Sub

        Public Shared Sub SetTop(element As UIElement, length As Double)
            element.CanvasTop = length
        End Sub

        Public Shared Function GetLeft(element As UIElement) As Double
            Return element.CanvasLeft
        End Function

        Public Shared Function GetTop(element As UIElement) As Double
            Return element.CanvasTop
        End Function
    End Class

    Public Class StackPanel
        Inherits Panel

        Friend Overrides Function SlotOf(child As UIElement) As Rect
            Return Stacked(Me, VisualChildren(), child)
        End Function

        ''' <summary>The slot of child below the visible elements before it.</summary>
        Friend Shared Function Stacked(panel As UIElement, children As UIElement(), child As UIElement) As Rect
            Dim slot As Rect = panel.HostBox
            For Each before As UIElement In children.TakeWhile(Function(c) c IsNot child).Where(Function(c) c.Visibility = Visibility.Visible)
                slot.Y += before.HostBox.Height
            Next
            Return slot
        End Function
    End Class

    Public Class ListBox
        Inherits Control

        Public Sub New()
            Items = New UIElementCollection(Me)
        End Sub

        ''' <summary>
        ''' Silverlight's Items accepts any object, but here only UIElements can be added, and each
        ''' is its own visual child.
        ''' </summary>
        Public ReadOnly Property Items As UIElementCollection

        Friend Overrides Function VisualChildren() As UIElement()
            Return Items.ToArray()
        End Function

        Friend Overrides Function SlotOf(child As UIElement) As Rect
            Return StackPanel.Stacked(Me, VisualChildren(), child)
        End Function
    End Class

    Public Class TextBlock
        Inherits FrameworkElement

        Public Property Text As String

        Public Overrides Function Shows() As String
            Return " text=""" & Text & """" & MyBase.Shows()
        End Function
    End Class

    Public Class Image
        Inherits FrameworkElement

        Public Property Source As Media.ImageSource

        Public Overrides Function Shows() As String
            Return " image=" & Source?.ToString() & MyBase.Shows()
        End Function
    End Class
End Namespace

Namespace System.Windows.Input
    Public Class MouseEventArgs
        Inherits RoutedEventArgs

        Private ReadOnly pointer As Point

        Friend Sub New(pointer As Point)
            Me.pointer = pointer
        End Sub

        ''' <summary>The pointer less the element's box corner.</summary>
        Public Function GetPosition(relativeTo As UIElement) As Point
            Dim box As Rect = If(relativeTo Is Nothing, New Rect(), relativeTo.HostBox)
            Return New Point(pointer.X - box.X, pointer.Y - box.Y)
        End Function
    End Class

    Public Class MouseButtonEventArgs
        Inherits MouseEventArgs

        Friend Sub New(pointer As Point)
            MyBase.New(pointer)
        End Sub
    End Class

    Public Class Cursor
    End Class

    Public Class Cursors
        Public Shared ReadOnly Property Arrow As New Cursor
        Public Shared ReadOnly Property Hand As New Cursor
    End Class
End Namespace

Namespace System.Windows.Media
    Public Class ImageSource
    End Class
End Namespace

Namespace System.Windows.Media.Imaging
    Public Class BitmapImage
        Inherits ImageSource

        Public Property UriSource As Uri

        ''' <summary>The image's URI, marked when no resource holds it.</summary>
        Public Overrides Function ToString() As String
            Return UriSource?.OriginalString & If(Application.OpenResource(UriSource) Is Nothing, " (missing)", "")
        End Function
    End Class
End Namespace

Namespace System.Windows.Media.Animation
    Public Class DoubleAnimation
        Friend Target As Object
        Friend TargetProperty As PropertyPath

        Public Property [To] As Double?
        Public Property Duration As TimeSpan
    End Class

    Public Class Storyboard
        Public Event Completed As EventHandler

        Public ReadOnly Property Children As New List(Of DoubleAnimation)

        Public Shared Sub SetTarget(element As DoubleAnimation, target As Object)
            element.Target = target
        End Sub

        Public Shared Sub SetTargetProperty(element As DoubleAnimation, path As PropertyPath)
            element.TargetProperty = path
        End Sub

        ''' <summary>Sets each animated property to its To value at once; Completed follows through the dispatcher.</summary>
        Public Sub Begin()
            ' Duration is ignored: each target property jumps straight to its To value, where
            ' Silverlight changes it over the Duration. Completed is raised only when the host
            ' drains the dispatcher, not during Begin.
            For Each animation As DoubleAnimation In Children
                animation.Target.GetType().GetProperty(animation.TargetProperty.Path).SetValue(animation.Target, animation.To.Value)
            Next
            Deployment.Current.Dispatcher.BeginInvoke(New Action(Sub() RaiseEvent Completed(Me, EventArgs.Empty)))
        End Sub
    End Class
End Namespace
