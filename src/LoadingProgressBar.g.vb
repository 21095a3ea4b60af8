' What Silverlight's build generates from LoadingProgressBar.xaml.
Namespace Palette
Partial Public Class LoadingProgressBar
    Public Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("/Palette;component/LoadingProgressBar.xaml", UriKind.Relative))
    End Sub
End Class
End Namespace
