' Stand-in for the phone's Microsoft.Phone.Controls classes: only the members that the app calls.
' PhoneApplicationFrame.Navigate shows a page of the app's as the phone does.

Namespace Microsoft.Phone.Controls

    Public Class PhoneApplicationPage
        Inherits UserControl
    End Class

    Public Class PhoneApplicationFrame
        Inherits ContentControl

        ''' <summary>Creates the class that the page's XAML names, shows it and raises its Loaded.</summary>
        Public Sub Navigate(source As Uri)
            Dim assembly = Application.Current.GetType().Assembly
            Dim name = Xaml.Read(assembly, source.OriginalString.TrimStart("/"c)).Attribute(Xaml.X + "Class").Value
            Dim page = DirectCast(Activator.CreateInstance(assembly.GetTypes().First(Function(t) t.FullName = name OrElse t.FullName.EndsWith("." & name))), FrameworkElement)
            Content = page
            page.RaiseLoaded()
        End Sub
    End Class

    Public Class Panorama
        Inherits ItemsControl
    End Class

    Public Class PanoramaItem
        Inherits ContentControl
        Public Property Header As Object
    End Class

End Namespace
