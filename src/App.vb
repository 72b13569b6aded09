Partial Public Class App
    Inherits System.Windows.Application

    ''' <summary>
    ''' The frame that the phone navigates to the manifest's page.
    ''' </summary>
    Public Property RootFrame As Microsoft.Phone.Controls.PhoneApplicationFrame

    Public Sub New()
        RootFrame = New Microsoft.Phone.Controls.PhoneApplicationFrame()
        RootVisual = RootFrame
    End Sub
End Class
