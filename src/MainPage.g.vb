' What Silverlight's build generates from MainPage.xaml: its named elements and InitializeComponent.
Namespace Palette
Partial Public Class MainPage
    Friend LayoutRoot As Grid
    Friend WithEvents lbCountries As ListBox
    Friend mapView As MapView
    Friend loadingBar As LoadingProgressBar
    Friend ddplane As Canvas
    Friend test As Image

    Public Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("/Palette;component/MainPage.xaml", UriKind.Relative))
        LayoutRoot = FindName("LayoutRoot")
        lbCountries = FindName("lbCountries")
        mapView = FindName("mapView")
        loadingBar = FindName("loadingBar")
        ddplane = FindName("ddplane")
        test = FindName("test")
    End Sub
End Class
End Namespace
