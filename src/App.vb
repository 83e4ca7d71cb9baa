Imports Windows.ApplicationModel.Activation
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Markup
''' <summary>
''' Serves both as the application object and as the XAML metadata provider that lets the frame turn
''' a page type into an instance.
''' </summary>
Public Class App
    Inherits Application
    Implements IXamlMetadataProvider

    Public Shared Sub Main()
        ' Runs before Application.Start, so the COM wrapper support for WinRT objects is in place
        ' before the framework creates any of them.
        WinRT.ComWrappersSupport.InitializeComWrappers()
        Application.Start(Sub(p)
                              ' Constructing App inside the callback makes it the running
                              ' application, and the framework then calls OnLaunched on it, so the
                              ' local variable is never read.
                              Dim myApp As New App
                          End Sub)
    End Sub

    'Show MainPage in a new Frame
    Protected Overrides Sub OnLaunched(e As LaunchActivatedEventArgs)
        Dim rootFrame As New Frame
        Window.Current.Content = rootFrame
        ' Navigating by type makes the frame ask GetXamlType about MainPage, and e.Arguments
        ' becomes that page's navigation parameter.
        rootFrame.Navigate(GetType(MainPage), e.Arguments)
        Window.Current.Activate()
    End Sub

    ' Frame.Navigate asks here for the pages of this assembly, as no XAML compiler has described them.
    Public Function GetXamlType(type As Type) As IXamlType Implements IXamlMetadataProvider.GetXamlType
        ' A Nothing type stops the check first, and IsSubclassOf excludes Page itself:
        ' GetType(MainPage) yields a PageXamlType, while Page, a framework control or Nothing all
        ' fall through to Nothing.
        If type IsNot Nothing AndAlso type.Assembly Is GetType(App).Assembly AndAlso type.IsSubclassOf(GetType(Page)) Then
            Return New PageXamlType(type)
        End If
        Return Nothing
    End Function

    Public Function GetXamlType(fullName As String) As IXamlType Implements IXamlMetadataProvider.GetXamlType
        ' A name not defined in this assembly makes Assembly.GetType return Nothing, which the
        ' other overload turns into Nothing.
        Return GetXamlType(GetType(App).Assembly.GetType(fullName))
    End Function

    Public Function GetXmlnsDefinitions() As XmlnsDefinition() Implements IXamlMetadataProvider.GetXmlnsDefinitions
        Return New XmlnsDefinition() {}
    End Function
End Class

'The type information of a page, so that the frame can create it
Public Class PageXamlType
    Implements IXamlType

    Public Sub New(type As Type)
        UnderlyingType = type
        FullName = type.FullName
    End Sub

    Public Function ActivateInstance() As Object Implements IXamlType.ActivateInstance
        ' Needs a public parameterless constructor on the page, as DataShowPage's New provides.
        Return Activator.CreateInstance(UnderlyingType)
    End Function

    Public ReadOnly Property UnderlyingType As Type Implements IXamlType.UnderlyingType
    Public ReadOnly Property FullName As String Implements IXamlType.FullName
    Public ReadOnly Property IsConstructible As Boolean = True Implements IXamlType.IsConstructible

    ' The framework describes Page itself; a page of this app adds nothing more to describe.
    Public ReadOnly Property BaseType As IXamlType Implements IXamlType.BaseType
    ''' <summary>
    ''' Left at their defaults, Nothing or False, so a page has no content property, item or key
    ''' type and is no collection, array or markup extension.
    ''' </summary>
    Public ReadOnly Property ContentProperty As IXamlMember Implements IXamlType.ContentProperty
    Public ReadOnly Property ItemType As IXamlType Implements IXamlType.ItemType
    Public ReadOnly Property KeyType As IXamlType Implements IXamlType.KeyType
    Public ReadOnly Property IsArray As Boolean Implements IXamlType.IsArray
    Public ReadOnly Property IsBindable As Boolean Implements IXamlType.IsBindable
    Public ReadOnly Property IsCollection As Boolean Implements IXamlType.IsCollection
    Public ReadOnly Property IsDictionary As Boolean Implements IXamlType.IsDictionary
    Public ReadOnly Property IsMarkupExtension As Boolean Implements IXamlType.IsMarkupExtension

    Public Function GetMember(name As String) As IXamlMember Implements IXamlType.GetMember
        Return Nothing
    End Function

    Public Function CreateFromString(value As String) As Object Implements IXamlType.CreateFromString
        Return Nothing
    End Function

    Public Sub AddToMap(instance As Object, key As Object, value As Object) Implements IXamlType.AddToMap
    End Sub

    Public Sub AddToVector(instance As Object, value As Object) Implements IXamlType.AddToVector
    End Sub

    Public Sub RunInitializer() Implements IXamlType.RunInitializer
    End Sub
End Class
