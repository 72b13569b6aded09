Option Strict On
Option Explicit On


Partial Public Class MainPage

    '''<remarks>
    '''自动生成的字段：MainPage.xaml 中命名的控件。
    '''</remarks>
    Friend WithEvents keyWords As Global.System.Windows.Controls.TextBox
    Friend WithEvents Button1 As Global.System.Windows.Controls.Button
    Friend WithEvents Loading As Global.System.Windows.Controls.ProgressBar
    Friend WithEvents ResultS As Global.System.Windows.Controls.ListBox
    Friend WithEvents GetMore As Global.System.Windows.Controls.Button
    Friend WithEvents txtTrack As Global.System.Windows.Controls.TextBlock
    Friend WithEvents txtState As Global.System.Windows.Controls.TextBlock
    Friend WithEvents positionIndicator As Global.System.Windows.Controls.ProgressBar
    Friend WithEvents textPosition As Global.System.Windows.Controls.TextBlock
    Friend WithEvents textRemaining As Global.System.Windows.Controls.TextBlock
    Friend WithEvents previous As Global.System.Windows.Controls.Button
    Friend WithEvents play As Global.System.Windows.Controls.Button
    Friend WithEvents pause As Global.System.Windows.Controls.Button
    Friend WithEvents [next] As Global.System.Windows.Controls.Button

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/MusicBox_Baidu;component/MainPage.xaml", Global.System.UriKind.Relative))
        Me.keyWords = CType(Me.FindName("keyWords"), Global.System.Windows.Controls.TextBox)
        Me.Button1 = CType(Me.FindName("Button1"), Global.System.Windows.Controls.Button)
        Me.Loading = CType(Me.FindName("Loading"), Global.System.Windows.Controls.ProgressBar)
        Me.ResultS = CType(Me.FindName("ResultS"), Global.System.Windows.Controls.ListBox)
        Me.GetMore = CType(Me.FindName("GetMore"), Global.System.Windows.Controls.Button)
        Me.txtTrack = CType(Me.FindName("txtTrack"), Global.System.Windows.Controls.TextBlock)
        Me.txtState = CType(Me.FindName("txtState"), Global.System.Windows.Controls.TextBlock)
        Me.positionIndicator = CType(Me.FindName("positionIndicator"), Global.System.Windows.Controls.ProgressBar)
        Me.textPosition = CType(Me.FindName("textPosition"), Global.System.Windows.Controls.TextBlock)
        Me.textRemaining = CType(Me.FindName("textRemaining"), Global.System.Windows.Controls.TextBlock)
        Me.previous = CType(Me.FindName("previous"), Global.System.Windows.Controls.Button)
        Me.play = CType(Me.FindName("play"), Global.System.Windows.Controls.Button)
        Me.pause = CType(Me.FindName("pause"), Global.System.Windows.Controls.Button)
        Me.[next] = CType(Me.FindName("next"), Global.System.Windows.Controls.Button)
    End Sub
End Class
