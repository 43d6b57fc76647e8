' A plain stand-in for UWP's Windows.UI.Xaml, which runs on Windows alone: the members that the
' app's files call, and those that let a test act as the user. Nothing is rendered or laid out.
Imports System.ComponentModel
Imports System.Reflection
Imports Windows.ApplicationModel.Activation
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Input
Imports Windows.UI.Xaml.Media

Namespace Windows.Foundation
    Public Structure Point
        Public X, Y As Double
    End Structure
End Namespace

Namespace Windows.ApplicationModel.Activation
    Public Class LaunchActivatedEventArgs
    End Class
End Namespace

Namespace Windows.UI.Input
    Public Structure ManipulationDelta
        Public Translation As Windows.Foundation.Point
        Public Scale As Single
    End Structure
End Namespace

Namespace Windows.UI.Xaml
    Public Class Application
        Protected Friend Overridable Sub OnLaunched(args As LaunchActivatedEventArgs)
        End Sub

        ' As Windows starts a packaged app: its folder becomes the current directory.
        Public Shared Sub Start(callback As Func(Of Object, Application))
            Directory.SetCurrentDirectory(AppContext.BaseDirectory)
            Window.Current = New Window
            callback(Nothing).OnLaunched(New LaunchActivatedEventArgs)
        End Sub

        ' Creates each x:Name element of the .xaml, sets its plain properties and hands it to the component.
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Dim xaml As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
            ' Only named elements are made, and none is added to a parent's Children or Content,
            ' whereas real XAML loading builds the whole element tree.
            For Each element In XElement.Load(AppPath(resourceLocator)).Descendants().Where(Function(x) x.Attribute(xaml + "Name") IsNot Nothing)
                Dim control = Activator.CreateInstance(Type.GetType("Windows.UI.Xaml.Controls." & element.Name.LocalName))
                For Each attribute In element.Attributes()
                    Dim [property] = control.GetType().GetProperty(attribute.Name.LocalName)
                    Dim converter = If([property] Is Nothing, Nothing, TypeDescriptor.GetConverter([property].PropertyType))
                    ' Attributes whose property type has no string converter, and attributes with
                    ' no matching property, are silently skipped.
                    If converter?.CanConvertFrom(GetType(String)) Then [property].SetValue(control, converter.ConvertFromInvariantString(attribute.Value))
                Next
                component.GetType().GetProperty(element.Attribute(xaml + "Name").Value, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(component, control)
            Next
        End Sub

        ' The file in the app's folder (the current directory) that an ms-appx:/// address names.
        Friend Shared Function AppPath(uri As Uri) As String
            Return Uri.UnescapeDataString(uri.AbsolutePath).TrimStart("/"c)
        End Function
    End Class

    Public NotInheritable Class Window
        Public Shared Property Current As Window
        Public Property Content As UIElement

        ''' <summary>
        ''' Does nothing here; on Windows it shows the window and brings it to the foreground.
        ''' </summary>
        Public Sub Activate()
        End Sub
    End Class

    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Class RoutedEventArgs
    End Class

    Public Class UIElement
        Friend CanvasLeft, CanvasTop As Double
        Public Property Visibility As Visibility
        Public Property RenderTransform As Object
        Public Property ManipulationMode As ManipulationModes
        Public Event ManipulationDelta(sender As Object, e As ManipulationDeltaRoutedEventArgs)

        ' A touch that moves or pinches the element; it reaches only an element whose ManipulationMode allows it.
        Public Sub PerformManipulationDelta(e As ManipulationDeltaRoutedEventArgs)
            If ManipulationMode <> 0 Then RaiseEvent ManipulationDelta(Me, e)
        End Sub
    End Class

    Public Class FrameworkElement
        Inherits UIElement
        Public Property Width As Double
        Public Property Height As Double
    End Class
End Namespace

Namespace Windows.UI.Xaml.Input
    <Flags>
    Public Enum ManipulationModes
        TranslateX = 1
        TranslateY = 2
        Scale = 32
    End Enum

    Public Class ManipulationDeltaRoutedEventArgs
        Inherits RoutedEventArgs
        Public Property Delta As Windows.UI.Input.ManipulationDelta
    End Class
End Namespace

Namespace Windows.UI.Xaml.Media
    Public Class CompositeTransform
        Public Property TranslateX As Double
        Public Property TranslateY As Double
        Public Property ScaleX As Double = 1
        Public Property ScaleY As Double = 1
    End Class

    Public Enum MediaElementState
        Closed
        Playing
    End Enum
End Namespace

Namespace Windows.UI.Xaml.Media.Imaging
    Public Class BitmapImage
        ''' <summary>
        ''' The stream is ignored and nothing is decoded, so the image never gets a pixel size as it
        ''' would on Windows.
        ''' </summary>
        Public Sub SetSource(streamSource As Windows.Storage.Streams.IRandomAccessStream)
        End Sub
    End Class
End Namespace

Namespace Windows.UI.Xaml.Navigation
    Public Class NavigationEventArgs
        Public Property Parameter As Object
    End Class
End Namespace

Namespace Windows.UI.Xaml.Controls
    Public Class Control
        Inherits FrameworkElement
        Public Property IsEnabled As Boolean = True
    End Class

    Public Class Page
        Inherits Control

        Protected Friend Overridable Sub OnNavigatedTo(e As Navigation.NavigationEventArgs)
        End Sub
    End Class

    Public Class Frame
        Inherits Control
        Public Property Content As Object

        ' Shows a new page of that type and hands it the parameter.
        Public Sub Navigate(sourcePageType As Type, Optional parameter As Object = Nothing)
            ' No back stack is kept and nothing is returned, unlike the real Frame, whose Navigate
            ' returns whether it succeeded.
            Dim page = CType(Activator.CreateInstance(sourcePageType), Page)
            Content = page
            page.OnNavigatedTo(New Navigation.NavigationEventArgs With {.Parameter = parameter})
        End Sub
    End Class

    Public Class Button
        Inherits Control
        Public Event Click(sender As Object, e As RoutedEventArgs)

        Public Sub PerformClick()
            RaiseEvent Click(Me, New RoutedEventArgs)
        End Sub
    End Class

    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Class ListBox
        Inherits Control
        Private index As Integer = -1
        Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Public ReadOnly Property Items As New List(Of Object)

        Public WriteOnly Property ItemsSource As Object
            Set(value As Object)
                Items.Clear()
                If value IsNot Nothing Then Items.AddRange(CType(value, Collections.IEnumerable).Cast(Of Object))
                SelectedIndex = -1
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return index
            End Get
            Set(value As Integer)
                If value = index Then Return
                index = value
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs)
            End Set
        End Property

        Public ReadOnly Property SelectedItem As Object
            Get
                Return If(index < 0, Nothing, Items(index))
            End Get
        End Property
    End Class

    Public Class Canvas
        Inherits FrameworkElement
        Public ReadOnly Property Children As New List(Of UIElement)

        Public Shared Sub SetLeft(element As UIElement, length As Double)
            element.CanvasLeft = length
        End Sub

        Public Shared Sub SetTop(element As UIElement, length As Double)
            element.CanvasTop = length
        End Sub

        Public Shared Function GetLeft(element As UIElement) As Double
            Return element.CanvasLeft
        End Function

        Public Shared Function GetTop(element As UIElement) As Double
            Return element.CanvasTop
        End Function
    End Class

    Public Class Image
        Inherits FrameworkElement
        Public Property Source As Object
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
    End Class

    ' Stands for the sound device: Play opens the file of its Source, as a player would.
    Public Class MediaElement
        Inherits FrameworkElement
        Public Property Source As Uri
        Public Property CurrentState As MediaElementState

        Public Sub Play()
            File.OpenRead(Application.AppPath(Source)).Dispose()
            CurrentState = MediaElementState.Playing
        End Sub
    End Class
End Namespace

Namespace Windows.UI.Popups
    ' Writes its text to standard output.
    Public Class MessageDialog
        Private ReadOnly content As String

        Public Sub New(content As String)
            Me.content = content
        End Sub

        Public Function ShowAsync() As Task
            Console.WriteLine(content)
            Return Task.CompletedTask
        End Function
    End Class
End Namespace
