' What Silverlight's build generates from App.xaml.
Namespace Palette
Partial Public Class App
    Public Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("/Palette;component/App.xaml", UriKind.Relative))
    End Sub
End Class
End Namespace
