' Lets the user load a photo, lay a movable, scalable picture chosen from the list built from
' claudia.xml over it, pick a sound from sound.xml, and save the placement as an XML file in the
' ClaudiaData2 folder of the Pictures library. DataShow fills all three list boxes. The controls
' unlock in order: reading a photo enables the picture list, choosing a picture enables the sound
' list and adds the overlay through claudiaShow, and choosing a sound enables saving. claudiaShow
' creates myClaudiaImage and myTrans. OnManipulationDelta updates them, and saveButton_Click reads
' them. Choosing a saved file shows myFrame and navigates it to DataShowPage with that file name.
Imports System.Text
Imports Windows.Foundation
Imports Windows.Foundation.Collections
Imports Windows.Storage
Imports Windows.Storage.Pickers
Imports Windows.Storage.Streams
Imports Windows.UI.Popups
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Input
Imports Windows.UI.Xaml.Media
Imports Windows.UI.Xaml.Media.Animation
Imports Windows.UI.Xaml.Media.Imaging
Imports Windows.UI.Xaml.Navigation


Public NotInheritable Class MainPage
    Inherits Page

    Private claudiaImage As StorageFile
    Private myClaudiaImage As Image
    ''' <summary>
    ''' Replaced by each claudiaShow call, so gestures and saving always use the most recently added
    ''' overlay's transform.
    ''' </summary>
    Private myTrans As CompositeTransform
    Private myFileName As String
    Private xmldoc As XElement
    ''' <summary>
    ''' Holds the "Large" attribute of the selected claudia.xml item. It is used both to load the
    ''' overlay and as the text of the saved Image element.
    ''' </summary>
    Private claudiaImageFileName As String
    Private myPersonalImage As StorageFile
    Private SoundFile As String
    Private soundXml As XElement
    Private mySelectedFile As String

    Public Sub New()
        Me.InitializeComponent()

    End Sub
    ''' <summary>
    ''' DataShow is an Async Sub and is not awaited, so the lists fill in after this method returns.
    ''' </summary>
    Protected Overrides Sub OnNavigatedTo(ByVal e As NavigationEventArgs)
        DataShow()
        MyBase.OnNavigatedTo(e)

    End Sub
    ''' <summary>
    ''' Hides the frame that shows a saved file and reloads the lists so they match the folder.
    ''' </summary>
    Private Sub backButton_Click(sender As Object, e As RoutedEventArgs) Handles backButton.Click
        myFrame.Visibility = Visibility.Collapsed
        DataShow()

    End Sub

    Private Sub claudiaListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles claudiaListBox.SelectionChanged

        Try
            If claudiaListBox.SelectedIndex >= 0 Then
                soundListBox.IsEnabled = True
            Else
                soundListBox.IsEnabled = False
            End If
            ' Index N matches the Nth Item because DataShow builds the list from the same
            ' Descendants("Item") sequence. At index -1, ElementAtOrDefault returns Nothing and
            ' the attribute access throws, which the empty Catch swallows.
            claudiaImageFileName = xmldoc.Descendants("Item").ElementAtOrDefault(claudiaListBox.SelectedIndex).Attribute("Large").Value
            ' Earlier overlays stay on the canvas; only the new one is tracked.
            claudiaShow()
        Catch
        End Try

    End Sub
    Private Sub soundListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles soundListBox.SelectionChanged
        Try
            If soundListBox.SelectedIndex >= 0 Then
                saveButton.IsEnabled = True
            Else
                saveButton.IsEnabled = False
            End If
            ' Stored only for the Wav attribute of the saved XML.
            SoundFile = soundXml.Descendants("Item").ElementAtOrDefault(soundListBox.SelectedIndex).Attribute("wav").Value
        Catch
        End Try

    End Sub
    Private Sub fileListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles fileListBox.SelectionChanged
        ' Rebinding or clearing ItemsSource raises this event with index -1.
        If fileListBox.SelectedIndex < 0 Then
            Exit Sub
        End If
        myFrame.Visibility = Visibility.Visible
        mySelectedFile = fileListBox.SelectedItem.ToString
        ' The selected string, such as "name.xml", is passed as the navigation parameter.
        myFrame.Navigate(GetType(DataShowPage), mySelectedFile)


    End Sub
    Private Async Sub DataShow()

        Dim myFolder As StorageFolder = KnownFolders.PicturesLibrary

        ' OpenIfExists creates the folder on first run and reuses it afterwards.
        Dim folder As StorageFolder = Await myFolder.CreateFolderAsync("ClaudiaData2", CreationCollisionOption.OpenIfExists)
        Dim files As IReadOnlyList(Of StorageFile) = Await folder.GetFilesAsync

        If files.Count > 0 Then
            Dim fileArray = New List(Of String)

            For Each file In files
                fileArray.Add(System.IO.Path.GetFileNameWithoutExtension(file.Path) & ".xml")
            Next
            fileListBox.ItemsSource = fileArray
        Else

            ' Clears the selection before removing the source so no stale item stays selected.
            fileListBox.SelectedIndex = -1
            fileListBox.ItemsSource = Nothing
        End If

        ' Loaded by relative path from the app package. Every Item must have "small" and "Large"
        ' attributes or the loops and selection handler fail.
        xmldoc = XElement.Load("claudia.xml")
        Dim claudiaObject As New List(Of ClaudiaInfo)
        For Each child As XElement In xmldoc.Descendants("Item")
            claudiaObject.Add(New ClaudiaInfo With {.ClaudiaImage = "ms-appx:///Images/" & child.Attribute("small").Value})
        Next
        claudiaListBox.ItemsSource = claudiaObject

        soundXml = XElement.Load("sound.xml")
        Dim soundObject As New List(Of String)

        ' The "word" attributes appear in the list, while the handler reads the parallel "wav"
        ' attribute by index.
        For Each child As XElement In soundXml.Descendants("Item")
            soundObject.Add(child.Attribute("word").Value)
        Next

        soundListBox.ItemsSource = soundObject

    End Sub
    Private Async Sub readButton_Click(sender As Object, e As RoutedEventArgs) Handles readButton.Click
        Try

            ' Removes the previous photo and any overlays before the new pick.
            Canvas1.Children.Clear()
            Dim fileOpenPicker As New FileOpenPicker
            fileOpenPicker.ViewMode = PickerViewMode.Thumbnail
            fileOpenPicker.SuggestedStartLocation = PickerLocationId.PicturesLibrary
            fileOpenPicker.FileTypeFilter.Add(".jpg")

            Me.myPersonalImage = Await fileOpenPicker.PickSingleFileAsync()

            ' A cancelled pick leaves myPersonalImage Nothing; reading its Path throws here, so the
            ' Catch disables claudiaListBox.
            Me.myFileName = System.IO.Path.GetFileNameWithoutExtension(myPersonalImage.Path) & ".jpg"

            If Me.myPersonalImage IsNot Nothing Then

                Dim myImageSource As New BitmapImage
                Using strm As IRandomAccessStream = Await Me.myPersonalImage.OpenReadAsync
                    myImageSource.SetSource(strm)
                End Using
                ' The 640x480 size matches the fixed PersonalImage values written by
                ' saveButton_Click.
                Dim image1 As New Image With {.Width = 640, .Height = 480, .Source = myImageSource}
                Canvas1.Children.Add(image1)
                ' The picture list is only enabled after a photo has actually loaded.
                claudiaListBox.IsEnabled = True

            End If
        Catch
            claudiaListBox.IsEnabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Deltas accumulate. Translation adds, and scale multiplies, so two deltas of 1.1 give a scale
    ''' of 1.21.
    ''' </summary>
    Private Sub OnManipulationDelta(mySender As Object, myArgs As ManipulationDeltaRoutedEventArgs)

        myTrans = CType(myClaudiaImage.RenderTransform, CompositeTransform)
        myTrans.TranslateX += myArgs.Delta.Translation.X
        myTrans.TranslateY += myArgs.Delta.Translation.Y
        myTrans.ScaleX *= myArgs.Delta.Scale
        myTrans.ScaleY *= myArgs.Delta.Scale

    End Sub
    Private Async Sub claudiaShow()

        Me.claudiaImage = Await StorageFile.GetFileFromApplicationUriAsync(New Uri("ms-appx:///Images/" & claudiaImageFileName))

        Dim myImageSource As New BitmapImage
        Using strm As IRandomAccessStream = Await Me.claudiaImage.OpenReadAsync
            myImageSource.SetSource(strm)
        End Using
        Dim image1 As New Image With {.Width = 400, .Height = 400, .Source = myImageSource}
        ' A fresh transform starts at scale 1 and offset 0, so each new overlay appears unscaled
        ' at the canvas origin.
        myTrans = New CompositeTransform
        image1.RenderTransform = myTrans
        ' Only translation and scale are enabled, which is all OnManipulationDelta handles.
        image1.ManipulationMode = ManipulationModes.TranslateX Or ManipulationModes.TranslateY Or ManipulationModes.Scale
        AddHandler image1.ManipulationDelta, AddressOf OnManipulationDelta
        myClaudiaImage = image1
        Canvas1.Children.Add(image1)

    End Sub
    Private Async Sub saveButton_Click(sender As Object, e As RoutedEventArgs) Handles saveButton.Click
        ' Records the displayed size. For example, 400 × 1.5 gives 600. CInt rounds to the nearest
        ' integer.
        Dim imageWidth As Integer = CInt(myClaudiaImage.Width * myTrans.ScaleX)
        Dim imageHeight As Integer = CInt(myClaudiaImage.Height * myTrans.ScaleY)
        Dim myFolder As StorageFolder = KnownFolders.PicturesLibrary

        Dim dataFolder As StorageFolder = Await myFolder.CreateFolderAsync("ClaudiaData2", CreationCollisionOption.OpenIfExists)
        ' Top and Left are the overlay's translation offsets from the canvas origin. The
        ' PersonalImage values are fixed constants rather than read from the photo.
        Dim Claudia = <Claudia>
                          <Info>
                              <Image Width=<%= imageWidth %> Height=<%= imageHeight %> Top=<%= myTrans.TranslateY.ToString %> Left=<%= myTrans.TranslateX.ToString %> Wav=<%= SoundFile %>><%= claudiaImageFileName %></Image>
                              <PersonalImage Width=<%= 640 %> Height=<%= 480 %> Top=<%= 167 %> Left=<%= 303 %>><%= myFileName %></PersonalImage>
                          </Info>
                      </Claudia>

        Dim str As String = Claudia.ToString

        ' The name has one-second resolution, so two saves within the same second overwrite each
        ' other through ReplaceExisting.
        Dim file As StorageFile = Await dataFolder.CreateFileAsync(Date.Now.ToString("yyyy年MM月dd日HH時mm分ss秒") & ".xml", CreationCollisionOption.ReplaceExisting)
        Using strm As IRandomAccessStream = Await file.OpenAsync(FileAccessMode.ReadWrite)
            Dim dataWriter As DataWriter = New DataWriter(strm)
            dataWriter.UnicodeEncoding = Streams.UnicodeEncoding.Utf8
            dataWriter.WriteString(str)
            ' StoreAsync commits the buffered string to the file before the stream is disposed.
            Await dataWriter.StoreAsync()
        End Using
        Canvas1.Children.Clear()

        ' Rebuilds the list the same way DataShow does, so the new file appears at once.
        Dim fileArray = New List(Of String)
        Dim files As IReadOnlyList(Of StorageFile) = Await dataFolder.GetFilesAsync

        If files.Count > 0 Then

            For Each xmlFile In files
                fileArray.Add(System.IO.Path.GetFileNameWithoutExtension(xmlFile.Path) & ".xml")
            Next
        Else

            fileListBox.Items.Clear()
        End If
        fileListBox.ItemsSource = fileArray
        ' Disables the sound list and save button so another save needs a new picture selection.
        soundListBox.IsEnabled = False
        saveButton.IsEnabled = False

    End Sub



End Class
