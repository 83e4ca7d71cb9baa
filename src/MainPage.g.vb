' What the XAML compiler would generate for MainPage.xaml, written by hand.
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls

Partial Public Class MainPage
    Private WithEvents claudiaListBox As ListBox
    Private WithEvents flowerListBox As ListBox
    Private Canvas1 As Canvas
    Private WithEvents frontClaudiaRadioButton As RadioButton
    Private WithEvents backClaudiaRadioButton As RadioButton
    Private WithEvents saveButton As Button
    Private WithEvents fileListBox As ListBox
    Private myFrame As Frame
    Private WithEvents backButton As Button

    Public Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("ms-appx:///MainPage.xaml"))
        claudiaListBox = FindName("claudiaListBox")
        flowerListBox = FindName("flowerListBox")
        Canvas1 = FindName("Canvas1")
        frontClaudiaRadioButton = FindName("frontClaudiaRadioButton")
        backClaudiaRadioButton = FindName("backClaudiaRadioButton")
        saveButton = FindName("saveButton")
        fileListBox = FindName("fileListBox")
        myFrame = FindName("myFrame")
        backButton = FindName("backButton")
    End Sub
End Class
