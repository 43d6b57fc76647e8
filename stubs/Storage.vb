' A plain stand-in for UWP's Windows.Storage: the members that the app's files call, working over
' System.IO at once (a finished Task); a missing file throws FileNotFoundException, as on Windows.
Imports Windows.Storage.Streams

Namespace Windows.Storage
    Public Enum CreationCollisionOption
        ReplaceExisting
        OpenIfExists
    End Enum

    Public Enum FileAccessMode
        ReadWrite
    End Enum

    Public NotInheritable Class KnownFolders
        ' The user's Pictures folder under HOME, made when missing.
        Public Shared ReadOnly Property PicturesLibrary As StorageFolder
            Get
                Return New StorageFolder(Directory.CreateDirectory(Path.Combine(Environment.GetEnvironmentVariable("HOME"), "Pictures")).FullName)
            End Get
        End Property
    End Class

    Public NotInheritable Class StorageFolder
        Public ReadOnly Property Path As String

        Friend Sub New(path As String)
            Me.Path = path
        End Sub

        Public Function CreateFolderAsync(desiredName As String, options As CreationCollisionOption) As Task(Of StorageFolder)
            ' The options argument is ignored here and an existing folder is simply opened,
            ' whereas Windows with ReplaceExisting would replace it.
            Return Task.FromResult(New StorageFolder(Directory.CreateDirectory(IO.Path.Combine(Path, desiredName)).FullName))
        End Function

        Public Function GetFilesAsync() As Task(Of IReadOnlyList(Of StorageFile))
            Return Task.FromResult(Of IReadOnlyList(Of StorageFile))(Directory.GetFiles(Path).Order().Select(Function(f) New StorageFile(f)).ToList())
        End Function

        Public Function GetFileAsync(name As String) As Task(Of StorageFile)
            Return StorageFile.GetFileFromPathAsync(IO.Path.Combine(Path, name))
        End Function

        ' The app asks only for ReplaceExisting: the file is made anew.
        Public Function CreateFileAsync(desiredName As String, options As CreationCollisionOption) As Task(Of StorageFile)
            Dim file = IO.Path.Combine(Path, desiredName)
            IO.File.Create(file).Dispose()
            Return Task.FromResult(New StorageFile(file))
        End Function
    End Class

    Public NotInheritable Class StorageFile
        Public ReadOnly Property Path As String

        Friend Sub New(path As String)
            Me.Path = path
        End Sub

        ' As on Windows, the path must be absolute.
        Public Shared Function GetFileFromPathAsync(path As String) As Task(Of StorageFile)
            If Not IO.Path.IsPathRooted(path) Then Throw New ArgumentException("The path is not absolute.", NameOf(path))
            If Not File.Exists(path) Then Throw New FileNotFoundException("No such file.", path)
            Return Task.FromResult(New StorageFile(path))
        End Function

        Public Shared Function GetFileFromApplicationUriAsync(uri As Uri) As Task(Of StorageFile)
            Return GetFileFromPathAsync(IO.Path.GetFullPath(Windows.UI.Xaml.Application.AppPath(uri)))
        End Function

        Public Function OpenReadAsync() As Task(Of IRandomAccessStream)
            Return Task.FromResult(Of IRandomAccessStream)(New FileRandomAccessStream(Path, FileMode.Open, FileAccess.Read))
        End Function

        ''' <summary>
        ''' The access mode is ignored and the file is always opened for reading and writing;
        ''' OpenOrCreate also makes a file that was deleted in the meantime, where Windows throws.
        ''' </summary>
        Public Function OpenAsync(accessMode As FileAccessMode) As Task(Of IRandomAccessStream)
            Return Task.FromResult(Of IRandomAccessStream)(New FileRandomAccessStream(Path, FileMode.OpenOrCreate, FileAccess.ReadWrite))
        End Function

        Public Function DeleteAsync() As Task
            ' File.Delete does nothing on a missing file, while the real DeleteAsync throws
            ' FileNotFoundException.
            File.Delete(Path)
            Return Task.CompletedTask
        End Function
    End Class

    Public NotInheritable Class FileIO
        Public Shared Function ReadTextAsync(file As StorageFile) As Task(Of String)
            Return Task.FromResult(IO.File.ReadAllText(file.Path))
        End Function
    End Class
End Namespace

Namespace Windows.Storage.Streams
    Public Enum UnicodeEncoding
        Utf8
    End Enum

    Public Interface IRandomAccessStream
        Inherits IDisposable
    End Interface

    Friend Class FileRandomAccessStream
        Inherits FileStream
        Implements IRandomAccessStream

        Friend Sub New(path As String, mode As FileMode, access As FileAccess)
            MyBase.New(path, mode, access)
        End Sub
    End Class

    Public Class DataWriter
        Private ReadOnly stream As Stream
        Public Property UnicodeEncoding As UnicodeEncoding

        Public Sub New(outputStream As IRandomAccessStream)
            stream = CType(outputStream, Stream)
        End Sub

        ''' <summary>
        ''' Bytes go straight to the stream, unlike the real DataWriter, which buffers them until
        ''' StoreAsync; UnicodeEncoding is ignored and UTF-8 without a byte order mark is always
        ''' written.
        ''' </summary>
        Public Sub WriteString(value As String)
            Dim bytes = New Text.UTF8Encoding(False).GetBytes(value)
            stream.Write(bytes, 0, bytes.Length)
        End Sub

        Public Function StoreAsync() As Task
            stream.Flush()
            Return Task.CompletedTask
        End Function
    End Class
End Namespace

Namespace Windows.Storage.Pickers
    Public Enum PickerViewMode
        Thumbnail
    End Enum

    Public Enum PickerLocationId
        PicturesLibrary
    End Enum

    ' Stands for the system's picker: it reads the chosen file's path from standard input; an empty line or none is a cancel.
    Public Class FileOpenPicker
        Public Property ViewMode As PickerViewMode
        Public Property SuggestedStartLocation As PickerLocationId
        Public ReadOnly Property FileTypeFilter As New List(Of String)

        Public Function PickSingleFileAsync() As Task(Of StorageFile)
            Dim path = Console.In.ReadLine()
            Return Task.FromResult(If(String.IsNullOrEmpty(path), Nothing, New StorageFile(IO.Path.GetFullPath(path))))
        End Function
    End Class
End Namespace
