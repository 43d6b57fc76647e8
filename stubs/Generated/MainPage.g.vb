' Stands for what the UWP XAML compiler generates from MainPage.xaml.
Imports Windows.UI.Xaml.Controls

<CompilerServices.DesignerGenerated>
Partial Class MainPage
    Friend WithEvents claudiaListBox As ListBox
    Friend WithEvents fileListBox As ListBox
    Friend WithEvents readButton As Button
    Friend WithEvents Canvas1 As Canvas
    Friend WithEvents soundListBox As ListBox
    Friend WithEvents saveButton As Button
    Friend WithEvents backButton As Button
    Friend WithEvents myFrame As Frame

    Public Sub InitializeComponent()
        Windows.UI.Xaml.Application.LoadComponent(Me, New Uri("ms-appx:///MainPage.xaml"))
    End Sub
End Class
