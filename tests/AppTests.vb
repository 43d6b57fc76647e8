Imports Windows.Foundation
Imports Windows.UI.Input
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Input
Imports Windows.UI.Xaml.Media

' Starts the app as Windows would, through App's Main, with HOME a folder of the test's own,
' and acts as its user.
Public Class AppTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets a fresh, empty HOME.
    ''' </summary>
    Private ReadOnly home As String = Directory.CreateTempSubdirectory().FullName
    ''' <summary>
    ''' The folder under Pictures where the tests expect the app to write its saved records.
    ''' </summary>
    Private ReadOnly records As String = Path.Combine(home, "Pictures", "ClaudiaData2")
    ''' <summary>
    ''' The photo lies in Pictures\Claudia; a test copies it elsewhere to reach the app's error
    ''' message.
    ''' </summary>
    Private ReadOnly photo As String = Path.Combine(home, "Pictures", "Claudia", "photo.jpg")
    Private page As MainPage

    Public Sub New()
        ' Must come before Start, because the stub's PicturesLibrary reads HOME on each access.
        Environment.SetEnvironmentVariable("HOME", home)
        Directory.CreateDirectory(Path.GetDirectoryName(photo))
        ' Three bytes are enough, since the stub's BitmapImage never decodes the stream.
        File.WriteAllBytes(photo, {1, 2, 3})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(home, True)
    End Sub

    Private Sub Start()
        App.Main({})
        ' In the stubs App.Main runs OnLaunched to its end synchronously, so the frame already
        ' holds MainPage when it returns.
        page = CType(CType(Window.Current.Content, Frame).Content, MainPage)
    End Sub

    ' Clicks readButton and answers the picker with that path ("" cancels).
    Private Sub Pick(path As String)
        ' The picker stub reads one line; for "" ReadLine returns Nothing, which it treats as a
        ' cancel.
        Console.SetIn(New StringReader(path))
        page.readButton.PerformClick()
    End Sub

    ' A photo, the second Claudia moved by (30, 20) and pinched by 1.5, the second sound, then save.
    Private Function SaveRecord(photoPath As String) As String
        Pick(photoPath)
        ' Index 1 is the second Claudia, whose image is claudia2 (see StartFillsTheLists).
        page.claudiaListBox.SelectedIndex = 1
        Dim pinch As New ManipulationDelta With {.Translation = New Point With {.X = 30, .Y = 20}, .Scale = 1.5F}
        ' Claudia's image is the last child, added over the photo; a 1.5 pinch of her 400×400 size
        ' gives 600×600, and the (30, 20) move gives Left 30 and Top 20, as
        ' SaveWritesTheMovedAndPinchedClaudia checks.
        page.Canvas1.Children.Last().PerformManipulationDelta(New ManipulationDeltaRoutedEventArgs With {.Delta = pinch})
        page.soundListBox.SelectedIndex = 1
        page.saveButton.PerformClick()
        ' Single fails if the save wrote no file or more than one, so the records folder must hold
        ' nothing else beforehand.
        Return Directory.GetFiles(records).Single()
    End Function

    Private Function OpenRecord() As DataShowPage
        ' Selecting the first saved file makes MainPage show that record in myFrame as a
        ' DataShowPage.
        page.fileListBox.SelectedIndex = 0
        Return CType(page.myFrame.Content, DataShowPage)
    End Function

    Private Shared Sub AssertImage(element As UIElement, width As Double, height As Double, left As Double, top As Double)
        Dim image = CType(element, Image)
        ' All four values are compared in one array, so a failure shows every one of them at once.
        Assert.Equal({width, height, left, top}, {image.Width, image.Height, Canvas.GetLeft(image), Canvas.GetTop(image)})
    End Sub

    <Fact>
    Public Sub StartFillsTheLists()
        Directory.CreateDirectory(records)
        File.WriteAllText(Path.Combine(records, "old.xml"), "<Claudia/>")
        Start()
        Assert.Equal({"old.xml"}, page.fileListBox.Items)
        Assert.Equal(3, page.claudiaListBox.Items.Count)
        Assert.Equal("ms-appx:///Images/claudia2_small.png", CType(page.claudiaListBox.Items(1), ClaudiaInfo).ClaudiaImage)
        Assert.Equal({"こんにちは", "ありがとう"}, page.soundListBox.Items)
    End Sub

    <Fact>
    Public Sub ReadButtonPutsThePhotoOnTheCanvasAndACancelClearsIt()
        Start()
        Pick(photo)
        AssertImage(page.Canvas1.Children.Single(), 640, 480, 0, 0)
        Assert.True(page.claudiaListBox.IsEnabled)
        Pick("")
        Assert.Empty(page.Canvas1.Children)
        Assert.False(page.claudiaListBox.IsEnabled)
    End Sub

    <Fact>
    Public Sub PickingAClaudiaPutsHerOnThePhoto()
        Start()
        ' Disabled first, since the stub's IsEnabled starts as True; otherwise the assertion below
        ' would pass without the selection doing anything.
        page.soundListBox.IsEnabled = False
        Pick(photo)
        page.claudiaListBox.SelectedIndex = 0
        Assert.True(page.soundListBox.IsEnabled)
        Assert.Equal(2, page.Canvas1.Children.Count)
        AssertImage(page.Canvas1.Children(1), 400, 400, 0, 0)
    End Sub

    <Fact>
    Public Sub PickingASoundEnablesSave()
        Start()
        ' As above: switched off first so that the sound selection has to be what enables it.
        page.saveButton.IsEnabled = False
        page.soundListBox.SelectedIndex = 0
        Assert.True(page.saveButton.IsEnabled)
    End Sub

    <Fact>
    Public Sub SaveWritesTheMovedAndPinchedClaudia()
        Start()
        Dim record = SaveRecord(photo)
        ' The saved file is named after the date and time of the save.
        Assert.Matches("^\d{4}年\d{2}月\d{2}日\d{2}時\d{2}分\d{2}秒\.xml$", Path.GetFileName(record))
        Dim info = XElement.Load(record).Element("Info")
        Dim claudia = info.Element("Image")
        Assert.Equal({"600", "600", "30", "20", "thanks.wav", "claudia2.png"},
                     {claudia.@Width, claudia.@Height, claudia.@Left, claudia.@Top, claudia.@Wav, claudia.Value})
        Assert.Equal("photo.jpg", info.Element("PersonalImage").Value)
        ' Saving clears the canvas and lists the new file, leaving save and sound choice disabled
        ' until a new photo and Claudia are chosen.
        Assert.Empty(page.Canvas1.Children)
        Assert.Equal({Path.GetFileName(record)}, page.fileListBox.Items)
        Assert.False(page.saveButton.IsEnabled)
        Assert.False(page.soundListBox.IsEnabled)
    End Sub

    <Fact>
    Public Sub OpeningARecordShowsItsPicturesWhereTheyWereSaved()
        Start()
        SaveRecord(photo)
        Dim show = OpenRecord()
        Assert.Equal(Visibility.Visible, page.myFrame.Visibility)
        Assert.Equal(2, show.ShowArea.Children.Count)
        ' The photo keeps its 640×480 size but is placed at (303, 167) on the show area, while
        ' Claudia keeps the size and position she was saved with.
        AssertImage(show.ShowArea.Children(0), 640, 480, 303, 167)
        AssertImage(show.ShowArea.Children(1), 600, 600, 30, 20)
    End Sub

    <Fact>
    Public Sub ARecordWhosePhotoIsNotInTheClaudiaFolderShowsTheMessageAndHerAlone()
        Dim elsewhere = Path.Combine(home, "photo2.jpg")
        File.Copy(photo, elsewhere)
        Start()
        SaveRecord(elsewhere)
        Dim output As New StringWriter
        ' The MessageDialog stub writes to standard output, so capturing it before opening the
        ' record makes the message checkable.
        Console.SetOut(output)
        Dim show = OpenRecord()
        Assert.Contains("ピクチャフォルダ内のClaudiaサブフォルダ内の画像を指定してください。", output.ToString())
        AssertImage(show.ShowArea.Children.Single(), 600, 600, 30, 20)
    End Sub

    <Fact>
    Public Sub PlayPlaysTheRecordsSound()
        Start()
        SaveRecord(photo)
        Dim show = OpenRecord()
        show.playButton.PerformClick()
        ' The second sound chosen in SaveRecord is the one stored as thanks.wav.
        Assert.Equal(New Uri("ms-appx:///Sounds/thanks.wav"), show.MediaElement1.Source)
        Assert.Equal(MediaElementState.Playing, show.MediaElement1.CurrentState)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheRecord()
        Start()
        Dim record = SaveRecord(photo)
        Dim show = OpenRecord()
        show.delButton.PerformClick()
        Assert.False(File.Exists(record))
        Assert.Empty(show.ShowArea.Children)
        Assert.Equal(Visibility.Visible, show.delTextBlock.Visibility)
        Assert.False(show.playButton.IsEnabled)
    End Sub

    <Fact>
    Public Sub BackHidesTheRecordAndListsTheRest()
        Start()
        SaveRecord(photo)
        ' The only record is deleted, so after Back the file list should be empty.
        OpenRecord().delButton.PerformClick()
        page.backButton.PerformClick()
        Assert.Equal(Visibility.Collapsed, page.myFrame.Visibility)
        Assert.Empty(page.fileListBox.Items)
    End Sub
End Class
