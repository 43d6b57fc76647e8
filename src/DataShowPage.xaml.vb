Imports Windows.Media.Capture
Imports Windows.Storage
Imports Windows.Storage.FileProperties
Imports Windows.Storage.Streams
Imports Windows.UI.Popups
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Media.Imaging
Imports Windows.UI.Xaml.Navigation
''' <summary>
''' 空白ページの項目テンプレートについては、http://go.microsoft.com/fwlink/?LinkId=234238 を参照してください
''' </summary>
Public NotInheritable Class DataShowPage
    Inherits Page
    Private mySelectedFile As String

    Private Sub playButton_Click(sender As Object, e As Windows.UI.Xaml.RoutedEventArgs) Handles playButton.Click
        MediaElement1.Play()
    End Sub
    Private Async Sub ErrorShow()
        Dim errorMessageDialog = New MessageDialog("ピクチャフォルダ内のClaudiaサブフォルダ内の画像を指定してください。")
        Await errorMessageDialog.ShowAsync()
    End Sub
    ''' <summary>
    ''' Deletes the selected picture from ClaudiaData2, then clears the display; the folder is
    ''' created if absent.
    ''' </summary>
    Private Async Sub delButton_Click(sender As Object, e As Windows.UI.Xaml.RoutedEventArgs) Handles delButton.Click
        'アプリケーション独自のフォルダー取得
        Dim pictureFolder = Await Windows.Storage.KnownFolders.PicturesLibrary.CreateFolderAsync("ClaudiaData2", CreationCollisionOption.OpenIfExists)

        ' mySelectedFile must be a file name directly inside that folder.
        Dim photoFile As StorageFile = Await pictureFolder.GetFileAsync(mySelectedFile)
        Await photoFile.DeleteAsync()

        ' Runs only after DeleteAsync completes, so the images stay if the delete throws.
        ShowArea.Children.Clear()

        delTextBlock.Visibility = Windows.UI.Xaml.Visibility.Visible
        playButton.IsEnabled = False

    End Sub

End Class
