Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Media.Imaging
Imports Windows.Storage
Imports Windows.Storage.Streams
Imports System.Xml.Linq
Imports Windows.UI.Xaml.Navigation
Public NotInheritable Class DataShowPage
    Inherits Page

    Public Sub New()

        ' Loads the XAML and fills savedImage and the text block fields, which OnNavigatedTo
        ' relies on.
        Me.InitializeComponent()

    End Sub

    'Show the saved picture and what it was made of
    Protected Overrides Async Sub OnNavigatedTo(e As NavigationEventArgs)
        MyBase.OnNavigatedTo(e)
        ' e.Parameter is the record's name, which saveButton_Click wrote into the local folder.
        Dim myRecordFile As StorageFile = Await ApplicationData.Current.LocalFolder.GetFileAsync(e.Parameter.ToString)
        ' The record is XML whose Image, Claudia and Flower child elements are read below; if one
        ' is missing, Element returns Nothing and reading its Value throws.
        Dim myRecord As XElement = XElement.Parse(Await FileIO.ReadTextAsync(myRecordFile))
        Dim myPictureFolder As StorageFolder = Await KnownFolders.PicturesLibrary.GetFolderAsync("FlowerAndClaudia")
        ' The Image element holds a file name inside the FlowerAndClaudia folder of the Pictures
        ' library.
        Dim myPicture As StorageFile = Await myPictureFolder.GetFileAsync(myRecord.Element("Image").Value)
        Dim myBit As New BitmapImage
        Using rafStream As IRandomAccessStreamWithContentType = Await myPicture.OpenReadAsync
            ' SetSource reads the stream before the Using block disposes it.
            myBit.SetSource(rafStream)
        End Using
        savedImage.Source = myBit
        claudiaTextBlock.Text = myRecord.Element("Claudia").Value
        flowerTextBlock.Text = myRecord.Element("Flower").Value
    End Sub

End Class
