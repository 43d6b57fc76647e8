' Stands for what the UWP XAML compiler generates from DataShowPage.xaml.
Imports Windows.UI.Xaml.Controls

<CompilerServices.DesignerGenerated>
Partial Class DataShowPage
    Friend WithEvents ShowArea As Canvas
    Friend WithEvents MediaElement1 As MediaElement
    Friend WithEvents playButton As Button
    Friend WithEvents delButton As Button
    Friend WithEvents delTextBlock As TextBlock

    Public Sub InitializeComponent()
        Windows.UI.Xaml.Application.LoadComponent(Me, New Uri("ms-appx:///DataShowPage.xaml"))
    End Sub
End Class
