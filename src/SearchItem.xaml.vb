Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media.Animation

''' <summary>
''' Shows one search result; name, author and version are mirrored into its text blocks, while URL,
''' key and icon are only kept in fields.
''' </summary>
Public Class SearchItem
    Inherits UserControl

    Dim ItemUrl_ As String = Nothing
    ''' <summary>
    ''' Nothing converts to 0 for a Long, so this starts at 0, the same value the constructor's Key
    ''' default gives.
    ''' </summary>
    Dim ItemKey_ As Long = Nothing
    Dim ItemName_ As String = Nothing
    Dim ItemIcon_ As Uri = Nothing
    Dim ItemAuthor_ As String = Nothing
    Dim ItemVersion_ As String = Nothing

    Public Sub New(Name As String, Author As String, Version As String, Optional Url As String = Nothing, Optional Key As Long = 0, Optional Icon As Uri = Nothing)
        MyBase.New()
        ' 该调用是设计器所必需的。
        InitializeComponent()

        ' Assigning through the properties after InitializeComponent fills the named text blocks;
        ' before that call they would not yet exist.
        MusicName = Name
        MusicAuthor = Author
        MusicVersion = Version
        ItemUrl_ = Url
        ItemKey_ = Key
        ItemIcon_ = Icon
    End Sub

    ''' <summary>
    ''' Reads return the stored field, not the displayed text, so the two match only while changes
    ''' go through this setter.
    ''' </summary>
    Public Property MusicName As String
        Get
            Return ItemName_
        End Get
        Set(value As String)
            ItemName_ = value
            ItemName.Text = ItemName_
        End Set
    End Property

    Public Property MusicAuthor As String
        Get
            Return ItemAuthor_
        End Get
        Set(value As String)
            ItemAuthor_ = value
            ItemAuthor.Text = ItemAuthor_
        End Set
    End Property

    Public Property MusicVersion As String
        Get
            Return ItemVersion_
        End Get
        Set(value As String)
            ItemVersion_ = value
            Version.Text = ItemVersion_
        End Set
    End Property

End Class
