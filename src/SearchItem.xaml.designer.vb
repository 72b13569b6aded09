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

End Class
