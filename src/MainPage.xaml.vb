' Builds a picture by layering a chosen Claudia image and a flower image on Canvas1, lets the user
' drag and pinch each one, and saves the canvas as a PNG together with an XML record of the
' choices. DataShow fills three list boxes: saved pictures from a Pictures library folder, Claudia
' thumbnails from claudia.xml and flowers from flower.xml. It runs on navigation, after Back and
' after each save. Choosing a Claudia item enables the flower list, and choosing a flower enables
' Save, so the usual order is Claudia, then flower, then save. claudiaShow and FlowerShow each
' keep one image per kind in a field and replace it on a new choice, using the z-order fields the
' radio buttons set.
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Media.Imaging
Imports Windows.Storage.Streams
Imports System.IO
Imports Windows.Storage
Imports Windows.UI
Imports Windows.UI.ViewManagement
Imports Windows.UI.Xaml.Media
Imports Windows.UI.Popups
Imports System.Xml.Linq
Imports Windows.UI.Xaml.Input
Imports Windows.UI.Xaml.Navigation
Public NotInheritable Class MainPage
    Inherits Page

    Public Sub New()

        Me.InitializeComponent()

    End Sub
    'Variables
    Dim claudiaImage As StorageFile
    Dim flowerImage As StorageFile
    Dim myFlowerImage As Image
    Dim myClaudiaImage As Image
    ''' <summary>
    ''' Both transform fields are reassigned from the sender on every manipulation event, so they
    ''' only hold whichever image was touched last.
    ''' </summary>
    Dim myTrans As CompositeTransform
    Dim myFlowerTrans As CompositeTransform
    Dim myClaudiaFileName As String
    ''' <summary>
    ''' A list index maps to the Item element at that position, because DataShow builds the Claudia
    ''' list in the document order of those elements.
    ''' </summary>
    Dim xmldoc As XElement
    Dim claudiaImageFileName As String
    Dim myPersonalImage As StorageFile
    Dim FlowerFile As String
    Dim flowerXml As XElement
    ''' <summary>
    ''' Both start at 0 until a radio button is checked. With equal ZIndex values, the image added
    ''' later to Canvas1 draws on top.
    ''' </summary>
    Dim claudiaIndex As Integer
    Dim flowerIndex As Integer

    Protected Overrides Sub OnNavigatedTo(e As NavigationEventArgs)
        'Indetify the xml and Insert into load
        DataShow()
        MyBase.OnNavigatedTo(e)
    End Sub

    'Button For Back the Main 
    Private Sub backButton_Click(sender As Object, e As RoutedEventArgs) Handles backButton.Click
        myFrame.Visibility = Windows.UI.Xaml.Visibility.Collapsed
        ' DataShow replaces the items of every list, so earlier selections do not carry over after
        ' Back.
        DataShow()

    End Sub

    'Accept Claudia Image Selection Changed
    Private Sub claudiaListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles claudiaListBox.SelectionChanged
        Try
            ' An index of -1 means nothing is chosen. The flower list is then disabled, the lookup
            ' below fails, and the empty Catch ends the handler without changing the canvas.
            If claudiaListBox.SelectedIndex >= 0 Then
                flowerListBox.IsEnabled = True

            Else
                flowerListBox.IsEnabled = False

            End If
            ' The same Item element supplied the thumbnail through its small attribute. Large
            ' names the full-size file that claudiaShow loads and that the save record stores.
            claudiaImageFileName = xmldoc.Descendants("Item")(claudiaListBox.SelectedIndex).Attribute("Large").Value
            claudiaShow()
        Catch
        End Try

    End Sub

    'Accept Flower Image Selection Changed
    Private Sub flowerListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles flowerListBox.SelectionChanged
        Try
            If flowerListBox.SelectedIndex >= 0 Then
                saveButton.IsEnabled = True
            Else
                saveButton.IsEnabled = False
            End If
            ' The text content of the Flower element is its file name, the same value DataShow
            ' prefixed with the Images URI for the list.
            FlowerFile = flowerXml.Descendants("Flower")(flowerListBox.SelectedIndex).Value
            FlowerShow()
        Catch
        End Try
    End Sub

    'Set Claudia Index for Imae
    Private Sub frontClaudiaRadioButton_Checked(sender As Object, e As RoutedEventArgs) Handles frontClaudiaRadioButton.Checked
        ' A value of 10 against 0 puts Claudia in front. The values are kept in fields so that
        ' images created later pick them up, and images already shown are updated here.
        claudiaIndex = 10
        flowerIndex = 0
        If myClaudiaImage IsNot Nothing Then
            myClaudiaImage.SetValue(Canvas.ZIndexProperty, claudiaIndex)
        End If
        If myFlowerImage IsNot Nothing Then
            myFlowerImage.SetValue(Canvas.ZIndexProperty, flowerIndex)
        End If
    End Sub
    'Set Claudia Index for Image
    Private Sub backClaudiaRadioButton_Checked(sender As Object, e As RoutedEventArgs) Handles backClaudiaRadioButton.Checked
        claudiaIndex = 0
        flowerIndex = 10
        If myClaudiaImage IsNot Nothing Then
            myClaudiaImage.SetValue(Canvas.ZIndexProperty, claudiaIndex)
        End If
        If myFlowerImage IsNot Nothing Then
            myFlowerImage.SetValue(Canvas.ZIndexProperty, flowerIndex)
        End If
    End Sub

    'Show Personal Data
    Private Sub fileListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles fileListBox.SelectionChanged
        Try
            myFrame.Visibility = Windows.UI.Xaml.Visibility.Visible
            Dim files As String
            ' SelectedItem is the ".xml" name built in DataShow. When the selection is cleared it
            ' is Nothing, ToString throws, and the Catch hides the frame again.
            files = fileListBox.SelectedItem.ToString
            myFrame.Navigate(GetType(DataShowPage), files)
        Catch
            myFrame.Visibility = Windows.UI.Xaml.Visibility.Collapsed
        End Try
    End Sub

    Private Async Sub DataShow()
        Dim current As StorageFolder = KnownFolders.PicturesLibrary
        ' OpenIfExists creates the folder on first use and reuses it afterwards. saveButton writes
        ' its PNGs to this same folder.
        Dim myPictureFolder As StorageFolder = Await current.CreateFolderAsync("FlowerAndClaudia", CreationCollisionOption.OpenIfExists)
        Dim filesInFolder As IReadOnlyList(Of StorageFile)
        filesInFolder = Await myPictureFolder.GetFilesAsync
        Dim files As StorageFile
        If filesInFolder.Count > 0 Then
            Dim fileNames As List(Of String) = New List(Of String)
            For Each files In filesInFolder
                ' A file named X.png becomes X.xml, the name saveButton gives the record. Every
                ' file in the folder is listed, not only the PNGs.
                fileNames.Add(Path.GetFileNameWithoutExtension(files.Path) & ".xml")
            Next
            fileListBox.ItemsSource = fileNames
        Else
            ' For an empty folder, the selection is cleared before the items are removed.
            fileListBox.SelectedIndex = -1
            fileListBox.ItemsSource = Nothing
        End If
        xmldoc = XElement.Load("claudia.xml")
        Dim claudiaSmallImage As List(Of ClaudiaInfo) = New List(Of ClaudiaInfo)
        Dim items = (From x In xmldoc.Descendants("Item") Select x)
        ' Each Item contributes one thumbnail URI from its small attribute, so list positions
        ' match Item positions.
        For Each item In items
            claudiaSmallImage.Add(New ClaudiaInfo() With {
                .ClaudiaImage = "ms-appx:///Images/" & item.Attribute("small").Value
            })
        Next
        claudiaListBox.ItemsSource = claudiaSmallImage
        flowerXml = XElement.Load("flower.xml")
        Dim flowerinformation As List(Of FlowerInfo) = New List(Of FlowerInfo)
        Dim flowers = (From y In flowerXml.Descendants("Flower") Select y)
        For Each flower In flowers
            ' Width and Height are divided by 10 for the list, so a Width of 400 gives 40. A
            ' missing or non-numeric attribute makes this throw.
            flowerinformation.Add(New FlowerInfo() With {
            .f_Width = CInt(flower.Attribute("Width").Value) / 10,
            .f_Height = CInt(flower.Attribute("Height").Value) / 10,
            .Flower = "ms-appx:///Images/" & flower.Value
        })
        Next
        flowerListBox.ItemsSource = flowerinformation
    End Sub

    'This make that the image show in the Frame, and that the image can be touched
    Private Async Sub claudiaShow()
        Dim newImage As StorageFile
        ' The Large file name is resolved under the Images folder of the app package.
        newImage = Await StorageFile.GetFileFromApplicationUriAsync(New Uri("ms-appx:///Images/" & claudiaImageFileName))
        Dim myBit As New BitmapImage
        Using rafStream As IRandomAccessStreamWithContentType = Await newImage.OpenReadAsync
            myBit.SetSource(rafStream)
        End Using
        ' The new picture takes the place of the one chosen before.
        If myClaudiaImage IsNot Nothing Then
            ' Removing the previous image means a new choice replaces the shown one instead of
            ' stacking on it.
            Canvas1.Children.Remove(myClaudiaImage)
        End If
        myClaudiaImage = New Windows.UI.Xaml.Controls.Image
        myClaudiaImage.Source = myBit
        ' The image starts at the bitmap's own pixel size. Later size changes come only through
        ' the transform.
        myClaudiaImage.Height = myBit.PixelHeight
        myClaudiaImage.Width = myBit.PixelWidth
        myClaudiaImage.IsHitTestVisible = False
        ' All gestures are allowed, but the handler below applies only translation and scale, so
        ' rotation has no effect.
        myClaudiaImage.ManipulationMode = ManipulationModes.All
        ' Each new image gets a fresh transform, so it starts untranslated at scale 1.
        Dim myCanvasTransform As CompositeTransform = New CompositeTransform()
        myClaudiaImage.SetValue(Canvas.ZIndexProperty, claudiaIndex)
        myClaudiaImage.RenderTransform = myCanvasTransform

        Canvas1.Children.Add(myClaudiaImage)

        myClaudiaImage.IsHitTestVisible = True
        ' Deltas accumulate on the image's own transform. Two pinch steps with Delta.Scale of 1.1,
        ' starting from 1, give 1.21. Using the same factor on both axes keeps the aspect ratio.
        AddHandler myClaudiaImage.ManipulationDelta, Sub(mySender As Object, myArgs As ManipulationDeltaRoutedEventArgs)
                                                         myTrans = CType(mySender, Image).RenderTransform
                                                         myTrans.TranslateX += myArgs.Delta.Translation.X
                                                         myTrans.TranslateY += myArgs.Delta.Translation.Y
                                                         myTrans.ScaleX *= myArgs.Delta.Scale
                                                         myTrans.ScaleY *= myArgs.Delta.Scale
                                                     End Sub
    End Sub

    ''' <summary>
    ''' Follows the same steps as claudiaShow, using FlowerFile, flowerIndex and the flower fields.
    ''' </summary>
    Private Async Sub FlowerShow()
        Dim newFlower As StorageFile = Await StorageFile.GetFileFromApplicationUriAsync(New Uri("ms-appx:///Images/" & FlowerFile))
        Dim myFlowerBit = New BitmapImage
        Using rafFlowerStream As IRandomAccessStreamWithContentType = Await newFlower.OpenReadAsync
            myFlowerBit.SetSource(rafFlowerStream)
        End Using
        If myFlowerImage IsNot Nothing Then
            Canvas1.Children.Remove(myFlowerImage)
        End If
        myFlowerImage = New Windows.UI.Xaml.Controls.Image
        myFlowerImage.Source = myFlowerBit
        ' The canvas shows the flower at its file's pixel size, not at the list size divided by
        ' 10.
        myFlowerImage.Height = myFlowerBit.PixelHeight
        myFlowerImage.Width = myFlowerBit.PixelWidth
        myFlowerImage.IsHitTestVisible = False
        myFlowerImage.ManipulationMode = ManipulationModes.All
        Dim myCanvasTransform As CompositeTransform = New CompositeTransform()
        myFlowerImage.SetValue(Canvas.ZIndexProperty, flowerIndex)
        myFlowerImage.RenderTransform = myCanvasTransform

        Canvas1.Children.Add(myFlowerImage)

        myFlowerImage.IsHitTestVisible = True
        ' Drags and pinches accumulate into the flower's own transform, independently of the
        ' Claudia image.
        AddHandler myFlowerImage.ManipulationDelta, Sub(mySender As Object, myflowerArgs As ManipulationDeltaRoutedEventArgs)
                                                        myFlowerTrans = CType(mySender, Image).RenderTransform
                                                        myFlowerTrans.TranslateX += myflowerArgs.Delta.Translation.X
                                                        myFlowerTrans.TranslateY += myflowerArgs.Delta.Translation.Y
                                                        myFlowerTrans.ScaleX *= myflowerArgs.Delta.Scale
                                                        myFlowerTrans.ScaleY *= myflowerArgs.Delta.Scale
                                                    End Sub
    End Sub

    Private Async Sub saveButton_Click(sender As Object, e As RoutedEventArgs) Handles saveButton.Click
        Dim current As StorageFolder = KnownFolders.PicturesLibrary
        Dim myPictureFolder As StorageFolder = Await current.CreateFolderAsync("FlowerAndClaudia", CreationCollisionOption.OpenIfExists)
        ' The 14-digit stamp is the base name of both the PNG and its record. Two saves in the
        ' same second replace the earlier pair because both use ReplaceExisting.
        myClaudiaFileName = DateTime.Now.ToString("yyyyMMddHHmmss")
        ' Render what Canvas1 shows now and write it as a PNG into the picture folder.
        Dim myRender As New RenderTargetBitmap
        ' The render captures the canvas as shown, including each image's current transform and
        ' z-order.
        Await myRender.RenderAsync(Canvas1)
        Dim myPixels As IBuffer = Await myRender.GetPixelsAsync
        myPersonalImage = Await myPictureFolder.CreateFileAsync(myClaudiaFileName & ".png", CreationCollisionOption.ReplaceExisting)
        Using myStream As IRandomAccessStream = Await myPersonalImage.OpenAsync(FileAccessMode.ReadWrite)
            Dim myEncoder As BitmapEncoder = Await BitmapEncoder.CreateAsync(BitmapEncoder.PngEncoderId, myStream)
            ' RenderTargetBitmap pixels are BGRA8 with premultiplied alpha, so the encoder is told
            ' that format, the render's size and 96 DPI.
            myEncoder.SetPixelData(BitmapPixelFormat.Bgra8, BitmapAlphaMode.Premultiplied, myRender.PixelWidth, myRender.PixelHeight, 96, 96, myPixels.ToArray)
            Await myEncoder.FlushAsync
        End Using
        ' The record goes into the local folder, so DataShow lists only the picture. DataShowPage
        ' reads it under the name DataShow gives the picture.
        Dim myRecord As New XElement("Picture",
            New XElement("Image", myPersonalImage.Name),
            New XElement("Claudia", claudiaImageFileName),
            New XElement("Flower", FlowerFile))
        ' The record stores the PNG's name, the Large file name and the flower file name.
        Dim myRecordFile As StorageFile = Await ApplicationData.Current.LocalFolder.CreateFileAsync(myClaudiaFileName & ".xml", CreationCollisionOption.ReplaceExisting)
        Await FileIO.WriteTextAsync(myRecordFile, myRecord.ToString)
        ' Refreshing adds the new PNG to fileListBox and also rebuilds the Claudia and flower
        ' lists.
        DataShow()
    End Sub

End Class
