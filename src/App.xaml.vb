Imports Windows.ApplicationModel.Activation
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls

''' <summary>
''' The app's start: shows MainPage in a frame that fills the window.
''' </summary>
NotInheritable Class App
    Inherits Application

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Protected Overrides Sub OnLaunched(e As LaunchActivatedEventArgs)
        Dim rootFrame As Frame = TryCast(Window.Current.Content, Frame)
        If rootFrame Is Nothing Then
            rootFrame = New Frame()
            Window.Current.Content = rootFrame
        End If

        ' MainPage opens the file picker as soon as it is navigated to, and a picker needs an
        ' active window, so the window is activated first.
        Window.Current.Activate()
        If rootFrame.Content Is Nothing Then
            rootFrame.Navigate(GetType(MainPage), e.Arguments)
        End If
    End Sub
End Class
