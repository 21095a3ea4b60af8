' Stand-in for the Silverlight plug-in's application classes (System.Windows.Application, Deployment,
' Dispatcher, HtmlPage): only the members Palette calls. LoadComponent builds a view from the XAML
' that the component's assembly holds as a resource.

Namespace System.Windows
    Public Class StartupEventArgs
        Inherits EventArgs
    End Class

    Public Class ApplicationUnhandledExceptionEventArgs
        Inherits EventArgs

        Public Sub New(exception As Exception)
            ExceptionObject = exception
        End Sub

        Public ReadOnly Property ExceptionObject As Exception
        Public Property Handled As Boolean
    End Class

    Public Class Application
        Public Event Startup(sender As Object, e As StartupEventArgs)
        Public Event [Exit](sender As Object, e As EventArgs)
        Public Event UnhandledException(sender As Object, e As ApplicationUnhandledExceptionEventArgs)

        Public Property RootVisual As UIElement

        Friend Sub OnStartup()
            RaiseEvent Startup(Me, New StartupEventArgs())
        End Sub

        Friend Sub OnExit()
            RaiseEvent [Exit](Me, EventArgs.Empty)
        End Sub

        Friend Sub OnUnhandledException(e As ApplicationUnhandledExceptionEventArgs)
            RaiseEvent UnhandledException(Me, e)
        End Sub

        ''' <summary>Opens a resource named like "/Palette;component/Images/Agency.png".</summary>
        Friend Shared Function OpenResource(uri As Uri) As IO.Stream
            Dim parts As String() = uri.OriginalString.TrimStart("/"c).Split({";component/"}, 2, StringSplitOptions.None)
            Return Reflection.Assembly.Load(parts(0)).GetManifestResourceStream(parts(1))
        End Function

        ''' <summary>
        ''' Sets the XAML root's attributes on component and builds its children: elements by type,
        ''' attributes as properties, attached "Type.Property" ones through Type.SetProperty, event
        ''' attributes hooked to the component's method of that name, x:Name kept for FindName.
        ''' </summary>
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Build(XElement.Load(OpenResource(resourceLocator)), component, component)
        End Sub

        Private Shared Function Build(node As XElement, element As Object, component As Object) As Object
            For Each attribute As XAttribute In node.Attributes()
                Dim name As String = attribute.Name.LocalName
                If attribute.IsNamespaceDeclaration OrElse name = "Class" Then Continue For
                Dim handler As Reflection.EventInfo = element.GetType().GetEvent(name)
                If name = "Name" Then
                    element.Name = attribute.Value
                    DirectCast(component, FrameworkElement).Names(attribute.Value) = element
                ElseIf name.Contains(".") Then
                    Dim setter As Reflection.MethodInfo = FindType("", name.Split("."c)(0), component).GetMethod("Set" & name.Split("."c)(1))
                    setter.Invoke(Nothing, {element, ConvertValue(attribute.Value, setter.GetParameters()(1).ParameterType)})
                ElseIf handler IsNot Nothing Then
                    handler.AddEventHandler(element, [Delegate].CreateDelegate(handler.EventHandlerType, component, attribute.Value))
                Else
                    Dim p As Reflection.PropertyInfo = element.GetType().GetProperty(name)
                    p.SetValue(element, ConvertValue(attribute.Value, p.PropertyType))
                End If
            Next
            For Each child As XElement In node.Elements()
                Dim built As Object = Build(child, Activator.CreateInstance(FindType(child.Name.NamespaceName, child.Name.LocalName, component)), component)
                If TypeOf element Is Panel Then element.Children.Add(built) Else element.Content = built
            Next
            Return element
        End Function

        Private Shared Function FindType(xmlns As String, name As String, component As Object) As Type
            If Not xmlns.StartsWith("clr-namespace:") Then Return GetType(UIElement).Assembly.GetExportedTypes().First(Function(t) t.Name = name)
            Dim parts As String() = xmlns.Substring(14).Split({";assembly="}, StringSplitOptions.None)
            Dim assembly As Reflection.Assembly = If(parts.Length > 1, Reflection.Assembly.Load(parts(1)), component.GetType().Assembly)
            Return assembly.GetType(parts(0) & "." & name, True)
        End Function

        Private Shared Function ConvertValue(text As String, type As Type) As Object
            If type.IsEnum Then Return [Enum].Parse(type, text)
            If type Is GetType(Thickness) Then
                Dim numbers As Double() = text.Split(","c).Select(Function(n) Double.Parse(n, Globalization.CultureInfo.InvariantCulture)).ToArray()
                Return New Thickness With {.Left = numbers(0), .Top = numbers(If(numbers.Length > 1, 1, 0))}
            End If
            Return Convert.ChangeType(text, type, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class Deployment
        Public Shared ReadOnly Property Current As New Deployment
        Public ReadOnly Property Dispatcher As New Threading.Dispatcher
    End Class
End Namespace

Namespace System.Windows.Threading
    ''' <summary>Queues work for the host, which runs it after each input and after start.</summary>
    Public Class Dispatcher
        Friend ReadOnly Queue As New Collections.Concurrent.ConcurrentQueue(Of Action)

        ''' <summary>
        ''' Silverlight's BeginInvoke returns a DispatcherOperation, but this one returns nothing.
        ''' The delegate waits in Queue until the host drains it, and its arguments are passed
        ''' through DynamicInvoke.
        ''' </summary>
        Public Sub BeginInvoke(method As [Delegate], ParamArray args As Object())
            Queue.Enqueue(Sub() method.DynamicInvoke(args))
        End Sub
    End Class
End Namespace

Namespace System.Windows.Browser
    Public Class HtmlPage
        Public Shared ReadOnly Property Window As New HtmlWindow
    End Class

    Public Class HtmlWindow
        ''' <summary>Writes the script to standard error, as a page's script console would show it.</summary>
        Public Function Eval(code As String) As Object
            ' Silverlight runs the script in the page and returns its result. Here nothing runs:
            ' the text only goes to standard error, and the result is always Nothing.
            Console.Error.WriteLine(code)
            Return Nothing
        End Function
    End Class
End Namespace
