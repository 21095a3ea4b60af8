' Stand-in for the Silverlight plug-in's host: it starts the application, shows its root visual,
' turns text lines into mouse input and prints the elements as a text screen after each line.

Namespace Silverlight
    Public Class Host
        Public Const Width As Double = 800
        Public Const Height As Double = 600

        Friend Shared Captured As UIElement
        Private Shared app As Application

        ''' <summary>Raises Startup, then Loaded on each element of the root visual.</summary>
        Public Shared Sub Start(application As Application)
            app = application
            Captured = Nothing
            Guard(Sub() app.OnStartup())
            Guard(Sub() Array.ForEach(Elements(app.RootVisual).OfType(Of FrameworkElement)().ToArray(), Sub(e) e.OnLoaded()))
        End Sub

        ''' <summary>Takes one line, "down X Y", "move X Y", "up X Y", an empty line or "quit"; False once the host has ended.</summary>
        Public Shared Function Send(line As String) As Boolean
            Dim words As String() = If(line, "quit").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then
                Guard(Nothing)
            ElseIf words(0) = "quit" Then
                app.OnExit()
                Return False
            Else
                Dim pointer As New Point(Double.Parse(words(1), Globalization.CultureInfo.InvariantCulture), Double.Parse(words(2), Globalization.CultureInfo.InvariantCulture))
                Guard(Sub() Press(words(0), pointer))
            End If
            Return True
        End Function

        ''' <summary>The plug-in's loop: start, then a text screen after each input line until quit or end of input.</summary>
        Public Shared Sub Run(application As Application, input As IO.TextReader, output As IO.TextWriter)
            Start(application)
            Do
                output.WriteLine(Screen())
            Loop While Send(input.ReadLine())
        End Sub

        ''' <summary>One line per visible element: its type, name, box and what it shows.</summary>
        Public Shared Function Screen() As String
            Return String.Concat(Elements(app.RootVisual).Select(Function(e) e.GetType().Name & " " & TryCast(e, FrameworkElement)?.Name & " " & e.HostBox.ToString() & e.Shows() & vbLf))
        End Function

        Private Shared Function Elements(root As UIElement) As IEnumerable(Of UIElement)
            If root Is Nothing OrElse root.Visibility <> Visibility.Visible Then Return {}
            Return {root}.Concat(root.VisualChildren().SelectMany(AddressOf Elements))
        End Function

        ''' <summary>Sends the input to the capturing element, else the topmost hit-test visible one, and bubbles it to the parents.</summary>
        Private Shared Sub Press(kind As String, pointer As Point)
            Dim target As UIElement = If(Captured, VisualTreeHelper.FindElementsInHostCoordinates(pointer, app.RootVisual).FirstOrDefault(Function(element) element.HitTestable))
            Dim e As New MouseButtonEventArgs(pointer)
            Do While target IsNot Nothing
                target.RaiseMouse(kind, e)
                target = target.ParentElement
            Loop
        End Sub

        ''' <summary>Runs a handler, then the dispatcher's work; what escapes raises UnhandledException and, unhandled, ends the host.</summary>
        Private Shared Sub Guard(handler As Action)
            Dim work As Action = Nothing
            Do
                Try
                    handler?.Invoke()
                Catch ex As Exception
                    Dim e As New ApplicationUnhandledExceptionEventArgs(If(TryCast(ex, Reflection.TargetInvocationException)?.InnerException, ex))
                    app.OnUnhandledException(e)
                    If Not e.Handled Then Throw
                End Try
                handler = If(Deployment.Current.Dispatcher.Queue.TryDequeue(work), work, Nothing)
            Loop While handler IsNot Nothing
        End Sub
    End Class
End Namespace
