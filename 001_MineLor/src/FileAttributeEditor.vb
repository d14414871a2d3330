Imports System.IO

''' <summary>
''' Cung cấp các phương tiện để thay đổi thuộc tính của một tập tin.
''' </summary>
Public NotInheritable Class FileAttributeEditor
    ''' <summary>
    ''' Khởi tạo một <see cref="FileAttributeEditor"/> cơ bản.
    ''' </summary>
    ''' <param name="path">Đường dẫn của tập tin.</param>
    ''' <remarks>Đường dẫn phải hợp lệ.</remarks>
    Public Sub New(ByVal path As String)
        Me._filePath = path
        ' Attributes are read once here, so the file must already exist. Edits stay in memory
        ' until Apply.
        Me._originalAttributes = IO.File.GetAttributes(path)
        Me._attributes = Me._originalAttributes
    End Sub

    Private _filePath As String

    ''' <summary>
    ''' Trả về đường dẫn của tập tin.
    ''' </summary>
    Public ReadOnly Property FilePath() As String
        Get
            Return _filePath
        End Get
    End Property
    Private _originalAttributes, _attributes As IO.FileAttributes

    ''' <summary>
    ''' Trả về các thuộc tính ban đầu của tập tin.
    ''' </summary>
    Public ReadOnly Property OriginalAttributes() As FileAttributes
        Get
            Return _originalAttributes
        End Get
    End Property

    ''' <summary>
    ''' Trả về các thuộc tính đã được thay đổi.
    ''' </summary>
    Public ReadOnly Property Attributes() As FileAttributes
        Get
            Return _attributes
        End Get
    End Property

    ''' <summary>
    ''' Thay đổi một thuộc tính nào đó của tập tin.
    ''' </summary>
    ''' <param name="attribute">Thuộc tính cần thay đổi.</param>
    ''' <param name="enabled">Trạng thái sử dụng thuộc tính cần thay đổi.</param>
    ''' <remarks><see cref="FileAttributes"/></remarks>
    Public Sub SetAttribute(ByVal attribute As FileAttributes, ByVal enabled As Boolean)
        If enabled Then
            _attributes = _attributes Or attribute
            Return
        End If

        ' Clears every flag in attribute. Example: Archive Or ReadOnly, with ReadOnly disabled,
        ' becomes Archive. A combined flag value is set or cleared as a whole.
        _attributes = _attributes And (Not attribute)
    End Sub

    ''' <summary>
    ''' Các thuộc tính của tập tin sẽ được cập nhật, <see cref="File.SetAttributes(String, FileAttributes)"/>
    ''' </summary>
    ''' <exception cref="IO.IOException">Xuất hiện trong khi thao tác với tập tin.</exception>
    ''' <remarks>Cần sử dụng mệnh đề như : <c>Try-Catch</c> để ngăn ngừa sự cố khi giá trị được đem vào từ bên ngoài.</remarks>
    Public Sub Apply()
        ' _originalAttributes is not updated, so Revert always returns to the values read at
        ' construction.
        File.SetAttributes(Me._filePath, Me._attributes)
    End Sub
    ''' <summary>
    ''' Khôi phục các thuộc tính ban đầu của tập tin.
    ''' </summary>
    ''' <exception cref="IO.IOException">Xuất hiện trong khi thao tác với tập tin.</exception>
    ''' <remarks>Cần sử dụng mệnh đề như : <c>Try-Catch</c> để ngăn ngừa sự cố khi giá trị được đem vào từ bên ngoài.</remarks>
    Public Sub Revert()
        ' _attributes is left unchanged, so Attributes still reports the edits after reverting.
        File.SetAttributes(Me._filePath, Me._originalAttributes)
    End Sub
End Class
