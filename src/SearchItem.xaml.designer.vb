Option Strict On
Option Explicit On


Partial Public Class SearchItem
    Inherits System.Windows.Controls.UserControl

    '''<summary>
    '''LayoutRoot 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''对字段的修改会将移到 .designer.vb 文件中的代码隐藏类
    '''</remarks>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid

    '''<summary>
    '''ItemName 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''对字段的修改会将移到 .designer.vb 文件中的代码隐藏类
    '''</remarks>
    Friend WithEvents ItemName As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''ItemAuthor 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''对字段的修改会将移到 .designer.vb 文件中的代码隐藏类
    '''</remarks>
    Friend WithEvents ItemAuthor As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''Version 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''对字段的修改会将移到 .designer.vb 文件中的代码隐藏类
    '''</remarks>
    Friend WithEvents Version As Global.System.Windows.Controls.TextBlock

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/MusicBox_Baidu;component/SearchItem.xaml", Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Global.System.Windows.Controls.Grid)
        Me.ItemName = CType(Me.FindName("ItemName"), Global.System.Windows.Controls.TextBlock)
        Me.ItemAuthor = CType(Me.FindName("ItemAuthor"), Global.System.Windows.Controls.TextBlock)
        Me.Version = CType(Me.FindName("Version"), Global.System.Windows.Controls.TextBlock)
    End Sub
End Class
