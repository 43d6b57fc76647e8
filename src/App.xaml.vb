Imports Windows.ApplicationModel.Activation
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls

''' <summary>
''' 既定の Application クラスを補完するアプリケーション固有の動作を提供します。
''' </summary>
NotInheritable Class App
    Inherits Application

    ''' <summary>
    ''' アプリケーションが起動されたときに呼び出されます。MainPage を Frame に表示します。
    ''' </summary>
    Protected Overrides Sub OnLaunched(e As LaunchActivatedEventArgs)
        ' TryCast gives Nothing when the window has no content yet or holds something other than a
        ' Frame, so a new Frame is made only then.
        Dim rootFrame As Frame = TryCast(Window.Current.Content, Frame)

        If rootFrame Is Nothing Then
            rootFrame = New Frame()
            Window.Current.Content = rootFrame
        End If

        ' A frame that already shows a page keeps it; MainPage is navigated to only the first
        ' time.
        If rootFrame.Content Is Nothing Then
            rootFrame.Navigate(GetType(MainPage))
        End If

        Window.Current.Activate()
    End Sub

End Class
