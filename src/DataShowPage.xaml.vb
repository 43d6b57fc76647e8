' Displays one saved record, whose file name arrives as the navigation parameter. The record is
' XML in Pictures\ClaudiaData2; OnNavigatedTo reads it and passes each image element to ImageShow,
' which places a picture on ShowArea at the element's saved size and position. The same record
' names a sound, which playButton plays. mySelectedFile is the only state shared between handlers:
' delButton_Click uses it to find and remove the same file.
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
    ''' <summary>
    ''' Set in OnNavigatedTo and read again by delButton_Click.
    ''' </summary>
    Private mySelectedFile As String

    ' Shows the chosen record's photo and Claudia where they were saved, and readies its sound.
    Protected Overrides Async Sub OnNavigatedTo(e As NavigationEventArgs)
        mySelectedFile = CStr(e.Parameter)
        Dim dataFolder = Await KnownFolders.PicturesLibrary.CreateFolderAsync("ClaudiaData2", CreationCollisionOption.OpenIfExists)
        ' Takes the first <Info> child of the root; it holds <PersonalImage> and <Image> elements
        ' carrying file names and layout attributes.
        Dim info = XElement.Parse(Await FileIO.ReadTextAsync(Await dataFolder.GetFileAsync(mySelectedFile))).<Info>.First()
        Try
            Dim claudiaFolder = Await KnownFolders.PicturesLibrary.CreateFolderAsync("Claudia", CreationCollisionOption.OpenIfExists)
            Await ImageShow(Await claudiaFolder.GetFileAsync(info.<PersonalImage>.Value), info.<PersonalImage>.First())
        Catch ex As IO.FileNotFoundException
            ErrorShow()
        End Try
        ' Added after the personal image, so it renders above it on the canvas.
        Await ImageShow(Await StorageFile.GetFileFromApplicationUriAsync(New Uri("ms-appx:///Images/" & info.<Image>.Value)), info.<Image>.First())
        MediaElement1.Source = New Uri("ms-appx:///Sounds/" & info.<Image>.@Wav)
        MyBase.OnNavigatedTo(e)
    End Sub
    Private Async Function ImageShow(imageFile As StorageFile, saved As XElement) As Task
        Dim myImageSource As New BitmapImage
        Using strm As IRandomAccessStream = Await imageFile.OpenReadAsync
            myImageSource.SetSource(strm)
        End Using
        ' For example, Width="120" with Left="30" puts a 120-wide image 30 units from the canvas's
        ' left edge.
        Dim image1 As New Image With {.Width = CDbl(saved.@Width), .Height = CDbl(saved.@Height), .Source = myImageSource}
        Canvas.SetLeft(image1, CDbl(saved.@Left))
        Canvas.SetTop(image1, CDbl(saved.@Top))
        ShowArea.Children.Add(image1)
    End Function

    Private Sub playButton_Click(sender As Object, e As Windows.UI.Xaml.RoutedEventArgs) Handles playButton.Click
        MediaElement1.Play()
    End Sub
    Private Async Sub ErrorShow()
        Dim errorMessageDialog = New MessageDialog("ピクチャフォルダ内のClaudiaサブフォルダ内の画像を指定してください。")
        Await errorMessageDialog.ShowAsync()
    End Sub
    ''' <summary>
    ''' Deletes the selected record from ClaudiaData2, then clears the display; the folder is
    ''' created if absent.
    ''' </summary>
    Private Async Sub delButton_Click(sender As Object, e As Windows.UI.Xaml.RoutedEventArgs) Handles delButton.Click
        'アプリケーション独自のフォルダー取得
        Dim dataFolder = Await Windows.Storage.KnownFolders.PicturesLibrary.CreateFolderAsync("ClaudiaData2", CreationCollisionOption.OpenIfExists)

        Dim recordFile As StorageFile = Await dataFolder.GetFileAsync(mySelectedFile)
        Await recordFile.DeleteAsync()

        ShowArea.Children.Clear()

        ' Disabling play means the removed record's sound can no longer be started from this page.
        delTextBlock.Visibility = Windows.UI.Xaml.Visibility.Visible
        playButton.IsEnabled = False

    End Sub

End Class
