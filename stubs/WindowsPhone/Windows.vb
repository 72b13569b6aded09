' Stand-in for the phone's System.Windows classes: only the members that the app calls, plus
' PerformTap for a finger. Application.LoadComponent builds a component from its XAML resource.

Namespace System.Windows

    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub RoutedEventHandler(sender As Object, e As RoutedEventArgs)

    Public Class UIElement
        Public Property Visibility As Visibility
        Public Event Tap As EventHandler(Of Input.GestureEventArgs)
        Public Event GotFocus As RoutedEventHandler

        ''' <summary>What a finger does: a tap reaches only a visible, enabled element.</summary>
        Public Sub PerformTap()
            Dim control = TryCast(Me, Controls.Control)
            If Visibility = Visibility.Visible AndAlso (control Is Nothing OrElse control.IsEnabled) Then OnTap()
        End Sub

        Protected Overridable Sub OnTap()
            RaiseEvent Tap(Me, New Input.GestureEventArgs())
        End Sub

        Friend Sub RaiseGotFocus()
            RaiseEvent GotFocus(Me, New RoutedEventArgs())
        End Sub
    End Class

    Public Class FrameworkElement
        Inherits UIElement
        ' The names that the component's XAML gives, filled by LoadComponent.
        Friend Names As Dictionary(Of String, Object)
        Public Property Name As String
        Public Property Tag As Object
        Public Event Loaded As RoutedEventHandler

        Public Function FindName(name As String) As Object
            Dim found As Object = Nothing
            Names?.TryGetValue(name, found)
            Return found
        End Function

        Friend Sub RaiseLoaded()
            RaiseEvent Loaded(Me, New RoutedEventArgs())
        End Sub
    End Class

    Public Class Application
        Public Shared Property Current As Application
        Public Property RootVisual As UIElement

        Public Sub New()
            Current = Me
        End Sub

        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Dim address = resourceLocator.OriginalString
            Dim root = Xaml.Read(component.GetType().Assembly, address.Substring(address.IndexOf("component/") + 10))
            Dim element = DirectCast(component, FrameworkElement)
            element.Names = New Dictionary(Of String, Object)
            Xaml.Fill(element, root, element)
        End Sub
    End Class

    Public Class MessageBox
        ''' <summary>
        ''' This stub prints the text and returns at once, with no result. The phone's
        ''' MessageBox.Show blocks on a dialog until it is dismissed and returns a MessageBoxResult.
        ''' </summary>
        Public Shared Sub Show(messageBoxText As String)
            Console.WriteLine("MessageBox: " & messageBoxText)
        End Sub
    End Class

    ' Builds elements from XAML: each element becomes the stand-in class of its name, and
    ' attributes that match a String, Object, Boolean, Double or enum property are set.
    Friend Module Xaml
        Friend ReadOnly X As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"

        Friend Function Read(assembly As Assembly, resource As String) As XElement
            Using stream = assembly.GetManifestResourceStream(resource)
                Return XElement.Load(stream)
            End Using
        End Function

        Friend Sub Fill(element As Object, node As XElement, component As FrameworkElement)
            For Each attribute In node.Attributes()
                If attribute.Name = X + "Name" Then
                    element.Name = attribute.Value
                    component.Names(attribute.Value) = element
                    Continue For
                End If
                Dim target = element.GetType().GetProperty(attribute.Name.LocalName)
                ' Some attributes are left unset here: markup extensions such as {Binding} or
                ' {StaticResource}, attributes in other namespaces, and names that aren't
                ' properties, event handlers among them. Real XAML loading applies bindings and
                ' hooks up the handlers.
                If attribute.Name.Namespace <> XNamespace.None OrElse attribute.Value.StartsWith("{") OrElse target Is Nothing Then Continue For
                Dim kind = target.PropertyType
                If kind.IsEnum Then
                    target.SetValue(element, [Enum].Parse(kind, attribute.Value))
                ElseIf kind Is GetType(String) OrElse kind Is GetType(Object) OrElse kind Is GetType(Boolean) OrElse kind Is GetType(Double) Then
                    target.SetValue(element, Convert.ChangeType(attribute.Value, If(kind Is GetType(Object), GetType(String), kind), CultureInfo.InvariantCulture))
                End If
            Next
            For Each child In node.Elements()
                ' Property elements such as Grid.RowDefinitions are skipped, so whatever they
                ' would set stays at its default here.
                If child.Name.LocalName.Contains(".") Then Continue For
                Dim made = Activator.CreateInstance(GetType(Xaml).Assembly.GetTypes().First(Function(t) t.IsPublic AndAlso t.Name = child.Name.LocalName))
                Fill(made, child, component)
                If TypeOf element Is Controls.ItemsControl Then
                    element.Items.Add(made)
                ElseIf TypeOf element Is Controls.Panel Then
                    element.Children.Add(made)
                Else
                    element.Content = made
                End If
            Next
        End Sub
    End Module

End Namespace

Namespace System.Windows.Input
    Public Class GestureEventArgs
        Inherits RoutedEventArgs
    End Class
End Namespace

Namespace System.Windows.Media
    Public Structure Color
        Public A, R, G, B As Byte

        Public Shared Function FromArgb(a As Byte, r As Byte, g As Byte, b As Byte) As Color
            Return New Color With {.A = a, .R = r, .G = g, .B = b}
        End Function
    End Structure

    Public Class Brush
    End Class

    Public Class SolidColorBrush
        Inherits Brush
        Public Property Color As Color

        Public Sub New(color As Color)
            Me.Color = color
        End Sub
    End Class
End Namespace
