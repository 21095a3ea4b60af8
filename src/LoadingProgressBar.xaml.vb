' User control whose appearance comes entirely from its XAML markup.
Imports System.Windows.Controls

Namespace Palette
Public Partial Class LoadingProgressBar
    Inherits UserControl

    ''' <summary>
    ''' Loads the markup; without it, the control would render empty.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
End Namespace
