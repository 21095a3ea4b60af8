' What Silverlight's build generates from CustomItem.xaml: its named elements and InitializeComponent.
Namespace Palette
Partial Public Class CustomItem
    Friend icon As Image
    Friend label As TextBlock

    Public Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("/Palette;component/CustomItem.xaml", UriKind.Relative))
        icon = FindName("icon")
        label = FindName("label")
    End Sub
End Class
End Namespace
