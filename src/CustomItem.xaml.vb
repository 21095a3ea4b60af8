Namespace Palette
''' <summary>
''' A palette item: the image of ImagePath beside the text of Text.
''' </summary>
Partial Public Class CustomItem
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Text As String
        Get
            Return label.Text
        End Get
        Set(value As String)
            label.Text = value
        End Set
    End Property

    Public Property ImagePath As Uri
        Get
            Return DirectCast(icon.Source, BitmapImage).UriSource
        End Get
        Set(value As Uri)
            icon.Source = New BitmapImage With {.UriSource = value}
        End Set
    End Property
End Class
End Namespace
