' Stand-in for the phone's System.Windows.Controls classes: only the members that the app calls,
' plus TypeText for the keyboard.

Namespace System.Windows.Controls

    Public Class Control
        Inherits FrameworkElement
        Public Property IsEnabled As Boolean = True

        ''' <summary>
        ''' Focus here always raises GotFocus and returns True, even for a disabled or collapsed
        ''' control. Silverlight instead returns False and moves no focus when the control can't
        ''' take it.
        ''' </summary>
        Public Function Focus() As Boolean
            RaiseGotFocus()
            Return True
        End Function
    End Class

    Public Class ContentControl
        Inherits Control
        Public Property Content As Object
    End Class

    Public Class UserControl
        Inherits Control
        Public Property Content As UIElement
    End Class

    Public Class Button
        Inherits ContentControl
        Public Event Click As RoutedEventHandler

        Protected Overrides Sub OnTap()
            RaiseEvent Click(Me, New RoutedEventArgs())
            MyBase.OnTap()
        End Sub
    End Class

    Public Class HyperlinkButton
        Inherits Button
    End Class

    Public Class TextChangedEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Delegate Sub TextChangedEventHandler(sender As Object, e As TextChangedEventArgs)

    Public Class TextBox
        Inherits Control
        Private _text As String = ""
        Private _allSelected As Boolean
        Public Event TextChanged As TextChangedEventHandler

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                _allSelected = False
                RaiseEvent TextChanged(Me, New TextChangedEventArgs())
            End Set
        End Property

        Public Sub SelectAll()
            _allSelected = True
        End Sub

        ''' <summary>What the keyboard does: the keys replace the selected text, or else go at the end.</summary>
        Public Sub TypeText(keys As String)
            Text = If(_allSelected, "", Text) & keys
        End Sub
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
        Public Property Text As String = ""
    End Class

    Public Class ProgressBar
        Inherits Control
        Public Property IsIndeterminate As Boolean
        Public Property Maximum As Double = 100
        Public Property Value As Double
    End Class

    Public Class ItemsControl
        Inherits Control
        Public ReadOnly Property Items As New ObservableCollection(Of Object)
    End Class

    Public Class ListBox
        Inherits ItemsControl
        ''' <summary>
        ''' Setting SelectedIndex raises no SelectionChanged here, unlike Silverlight's ListBox.
        ''' </summary>
        Public Property SelectedIndex As Integer = -1

        Public Sub New()
            AddHandler Items.CollectionChanged, Sub(sender, e) If e.Action = NotifyCollectionChangedAction.Reset Then SelectedIndex = -1
        End Sub

        Public ReadOnly Property SelectedItem As Object
            Get
                Return If(SelectedIndex >= 0 AndAlso SelectedIndex < Items.Count, Items(SelectedIndex), Nothing)
            End Get
        End Property
    End Class

    Public Class Panel
        Inherits FrameworkElement
        Public ReadOnly Property Children As New List(Of UIElement)
        Public Property Background As Media.Brush
    End Class

    Public Class Grid
        Inherits Panel
    End Class

    Public Class StackPanel
        Inherits Panel
    End Class

End Namespace
