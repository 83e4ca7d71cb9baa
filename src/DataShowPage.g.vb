' What the XAML compiler would generate for DataShowPage.xaml, written by hand.
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls

Partial Public Class DataShowPage
    Private savedImage As Image
    Private claudiaTextBlock As TextBlock
    Private flowerTextBlock As TextBlock

    Public Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("ms-appx:///DataShowPage.xaml"))
        savedImage = FindName("savedImage")
        claudiaTextBlock = FindName("claudiaTextBlock")
        flowerTextBlock = FindName("flowerTextBlock")
    End Sub
End Class
