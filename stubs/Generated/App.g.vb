' Stands for what the UWP XAML compiler generates for App: the program's entry point.
Partial Class App
    Public Shared Sub Main(args As String())
        Windows.UI.Xaml.Application.Start(Function(p) New App())
    End Sub
End Class
