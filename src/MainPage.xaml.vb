' Lets the user pick a picture, mark a rectangular region on it by dragging, and show that region
' cropped into a second image. Navigation opens the picker and keeps the chosen file in myFile.
' Dragging on the content panel draws Rectangle1 out from StartPoint, and dragging the rectangle
' itself moves it. The button then reads the file again and crops it at the rectangle's margin and
' size. Each handler keeps the right and bottom margins at zero, so the left and top margins act
' as the rectangle's position.
Imports Windows.UI
Imports Windows.UI.Popups
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Input
Imports Windows.UI.Xaml.Media.Imaging
Imports Windows.Storage.Pickers
Imports Windows.Storage
Imports Windows.ApplicationModel.DataTransfer
Imports Windows.UI.Xaml.Media
Imports Windows.UI.Xaml.Shapes

''' <summary>
''' 可以在其本身使用或导航至 Frame 内部的空白页。
''' </summary>
Public NotInheritable Class MainPage
    Inherits Page
    Dim myBmp As New Media.Imaging.BitmapImage
    Dim myFile As StorageFile
    Dim StartPoint As Windows.Foundation.Point

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' For example, starting at (100,50) and dragging by (-30,20) gives a corner at (70,50) and a
    ''' size of 30 by 20.
    ''' </summary>
    Private Sub ContentPanel_ManipulationDelta(sender As Object, e As ManipulationDeltaRoutedEventArgs)
        ' Cumulative translation makes the size the total drag from the start point.
        ' A drag up or to the left moves the corner there, as a size may not be negative.
        Rectangle1.Margin = New Thickness(StartPoint.X + Math.Min(0.0, e.Cumulative.Translation.X), StartPoint.Y + Math.Min(0.0, e.Cumulative.Translation.Y), 0, 0)
        Rectangle1.Width = Math.Abs(e.Cumulative.Translation.X)
        Rectangle1.Height = Math.Abs(e.Cumulative.Translation.Y)
    End Sub

    Private Sub ContentPanel_ManipulationStarted(sender As Object, e As ManipulationStartedRoutedEventArgs)
        StartPoint = e.Position
        ' Shrinking to zero size at the touch point before showing it keeps an earlier selection
        ' from appearing at the new spot.
        Rectangle1.Margin = New Thickness(e.Position.X, e.Position.Y, 0, 0)
        Rectangle1.Width = 0.0
        Rectangle1.Height = 0.0
        Rectangle1.Visibility = Windows.UI.Xaml.Visibility.Visible
    End Sub

    Private Sub Rectangle1_ManipulationDelta(sender As Object, e As ManipulationDeltaRoutedEventArgs)
        ' Uses the per-event Delta rather than the cumulative one, so each event adds only the new
        ' movement to the margin.
        Rectangle1.Margin = New Thickness(Rectangle1.Margin.Left + e.Delta.Translation.X, Rectangle1.Margin.Top + e.Delta.Translation.Y, 0, 0)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Marking these events handled keeps the panel's handlers from restarting the selection while
    ''' the rectangle is being moved.
    ''' </summary>
    Private Sub Rectangle1_ManipulationStarted(sender As Object, e As ManipulationStartedRoutedEventArgs)
        e.Handled = True
    End Sub

    Protected Overrides Async Sub OnNavigatedTo(e As Navigation.NavigationEventArgs)
        Dim Opicker As New Pickers.FileOpenPicker
        Opicker.ViewMode = Pickers.PickerViewMode.Thumbnail
        Opicker.SuggestedStartLocation = Pickers.PickerLocationId.PicturesLibrary
        Opicker.FileTypeFilter.Add("*")
        myFile = Await Opicker.PickSingleFileAsync()

        ' If the picker is cancelled, myFile stays Nothing and the crop button does nothing.
        If (myFile IsNot Nothing) Then
            Using stream = Await myFile.OpenReadAsync()
                myBmp.SetSource(stream)
            End Using
            Image1.Source = myBmp
        End If
    End Sub

    Private Async Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        ' A NaN width means no selection has been drawn yet.
        If myFile Is Nothing OrElse Double.IsNaN(Rectangle1.Width) Then Return
        Dim wb As New Windows.UI.Xaml.Media.Imaging.WriteableBitmap(CInt(Rectangle1.Width), CInt(Rectangle1.Height))
        Using stream = Await myFile.OpenReadAsync()
            wb.SetSource(stream)
        End Using

        Dim cropbmp As WriteableBitmap = wb.Crop(CInt(Rectangle1.Margin.Left), CInt(Rectangle1.Margin.Top), CInt(Rectangle1.Width), CInt(Rectangle1.Height))
        resultImage.Source = cropbmp
        cropbmp.Invalidate()
    End Sub
End Class
