' Stand-in for the phone: it starts the app as a phone does, then takes the finger's taps and the
' keyboard's words from standard input, one command a line, and prints the screen on "show".
Public Module PhoneHost

    ''' <summary>Creates App and navigates its frame to the page that WMAppManifest.xml names.</summary>
    Public Function Start() As App
        Dim app As New App()
        Dim manifest = XElement.Load(GetType(App).Assembly.GetManifestResourceStream("WMAppManifest.xml"))
        app.RootFrame.Navigate(New Uri("/" & manifest.Descendants("DefaultTask").First().@NavigationPage, UriKind.Relative))
        Return app
    End Function

    Sub Main()
        Dim page As FrameworkElement = Nothing
        UIThread.Invoke(Sub() page = Start().RootFrame.Content)
        Dim line = Console.ReadLine()
        While line IsNot Nothing
            UIThread.Invoke(Sub() Command(page, line))
            line = Console.ReadLine()
        End While
        ' The work already queued runs before the program ends.
        UIThread.Settle()
    End Sub

    ' type NAME [TEXT], tap NAME [INDEX] or show.
    Private Sub Command(page As FrameworkElement, line As String)
        Dim words = line.Split(" "c, 3)
        Dim target = If(words.Length > 1, page.FindName(words(1)), Nothing)
        Dim row = -1
        If line = "show" Then
            Show(page)
        ElseIf words(0) = "type" AndAlso TypeOf target Is TextBox Then
            target.Focus()
            If words.Length > 2 Then target.TypeText(words(2))
        ElseIf words(0) = "tap" AndAlso TypeOf target Is UIElement AndAlso (words.Length = 2 OrElse TypeOf target Is ListBox AndAlso Integer.TryParse(words(2), row) AndAlso row >= 0 AndAlso row < target.Items.Count) Then
            If row >= 0 Then target.SelectedIndex = row
            target.PerformTap()
        Else
            Console.WriteLine("unknown command or name: " & line)
        End If
    End Sub

    ' One line an element in page order; a list row made of its own control prints its texts.
    Private Sub Show(element As Object, Optional prefix As String = "")
        If Not TypeOf element Is UIElement OrElse element.Visibility = Visibility.Collapsed Then Return
        Dim line As String = Nothing
        If TypeOf element Is PanoramaItem Then
            line = $"== {element.Header} =="
        ElseIf TypeOf element Is TextBlock Then
            line = element.Text
        ElseIf TypeOf element Is TextBox Then
            line = $"{element.Name}: [{element.Text}]"
        ElseIf TypeOf element Is Button Then
            line = $"{element.Name}: <{element.Content}>" & If(element.IsEnabled, "", " (disabled)")
        ElseIf TypeOf element Is ProgressBar Then
            line = $"{element.Name}: " & If(element.IsIndeterminate, "(indeterminate)", $"{element.Value:0} of {element.Maximum:0}")
        ElseIf prefix <> "" Then
            Dim texts As New List(Of String)
            AddTexts(element, texts)
            line = String.Join(" | ", texts)
        End If
        If line IsNot Nothing Then Console.WriteLine(prefix & line)
        If TypeOf element Is ListBox Then
            For i = 0 To element.Items.Count - 1
                Show(element.Items(i), $"  {i}: ")
            Next
        ElseIf prefix = "" Then
            For Each child In Children(element)
                Show(child)
            Next
        End If
    End Sub

    Private Sub AddTexts(element As Object, texts As List(Of String))
        If TypeOf element Is TextBlock Then texts.Add(element.Text)
        For Each child In Children(element)
            AddTexts(child, texts)
        Next
    End Sub

    Private Function Children(element As Object) As IEnumerable
        If TypeOf element Is Panel Then Return element.Children
        If TypeOf element Is ItemsControl Then Return element.Items
        If TypeOf element Is ContentControl OrElse TypeOf element Is UserControl Then Return {element.Content}
        Return {}
    End Function

End Module
