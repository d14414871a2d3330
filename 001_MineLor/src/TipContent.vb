Imports System.ComponentModel

''' <summary>
''' What a ToolTipForm shows: a bold title, an image beside the body text, and a footer under a
''' separator. Each change is announced through PropertyChanged so the form can lay itself out
''' again.
''' </summary>
Public NotInheritable Class TipContent
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _title As String
    Private _contents As String
    Private _footer As String
    Private _image As Image

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            If String.Equals(_title, value) Then Return
            _title = value
            OnPropertyChanged("Title")
        End Set
    End Property

    Public Property Contents() As String
        Get
            Return _contents
        End Get
        Set(ByVal value As String)
            If String.Equals(_contents, value) Then Return
            _contents = value
            OnPropertyChanged("Contents")
        End Set
    End Property

    Public Property Footer() As String
        Get
            Return _footer
        End Get
        Set(ByVal value As String)
            If String.Equals(_footer, value) Then Return
            _footer = value
            OnPropertyChanged("Footer")
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return _image
        End Get
        Set(ByVal value As Image)
            If _image Is value Then Return
            _image = value
            OnPropertyChanged("Image")
        End Set
    End Property

    Private Sub OnPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
End Class
