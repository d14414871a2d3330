Imports System.ComponentModel
Imports System.Drawing.Imaging

''' <summary>
''' Cung cấp các chức năng để tách một hình ảnh thành các phần và vẽ chúng lên một vùng có kích thước bất kì.
''' </summary>
<ToolboxItem(True)> _
Public NotInheritable Class ButtonSkin
    Inherits Component
    Implements ICloneable

    ''' <summary>
    ''' Xảy ra khi hình ảnh hoặc một chỉ số thay đổi.
    ''' </summary>
    Public Event ImageChanged As ChangedHandler

    ''' <summary>
    ''' Đại diện cho phương thức xử lý sự kiện thay đổi.
    ''' </summary>
    Public Delegate Sub ChangedHandler()

#Region "Enum"
    ''' <summary>
    ''' Liệt kê các phần của một hình ảnh.
    ''' </summary>
    Public Enum SkinPart As Integer
        ''' <summary>
        ''' These values are indices into _parts and must stay contiguous from 0 to 8. Adding a part
        ''' requires enlarging _parts and the clearing loop in SplitImage.
        ''' </summary>
        Top = 0
        Bottom = 1
        Left = 2
        Right = 3
        Center = 4
        TopLeft = 5
        TopRight = 6
        BottomLeft = 7
        BottomRight = 8
    End Enum

    ''' <summary>
    ''' Liệt kê các kiểu dựng sẵn.
    ''' </summary>
    Public Enum SkinPreset As Integer
        ''' <summary>
        ''' None makes Preloaded and Create return Nothing.
        ''' </summary>
        None = 0
        Blue = 1
        Green = 2
        Office = 3
    End Enum
#End Region

#Region "Trường"
    Private _sourceImage As Image
    ''' <summary>
    ''' Nine slots, one per SkinPart value.
    ''' </summary>
    Private _parts As Image() = New Image(8) {}
    Private _buttonCount As Integer = 5
    Private _cornerSize As Integer = 5
    Private _partSize As Size
    ''' <summary>
    ''' -1, or an index past the last band, marks a part with no assigned band.
    ''' </summary>
    Private _centerIndex As Integer = -1
    Private _topIndex As Integer = -1
    Private _bottomIndex As Integer = -1
    Private _leftIndex As Integer = -1
    Private _rightIndex As Integer = -1
    Private _topLeftIndex As Integer = -1
    Private _topRightIndex As Integer = -1
    Private _bottomLeftIndex As Integer = -1
    Private _bottomRightIndex As Integer = -1
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Khởi tạo một <see cref="ButtonSkin"/> cơ sở.
    ''' </summary>
    ''' <remarks>Cần phải thiết lập giá trị <see cref="SourceImage"/> sau đó.</remarks>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Khởi tạo một <see cref="ButtonSkin"/> như ý.
    ''' </summary>
    ''' <param name="image">Hình ảnh sẽ được dùng.</param>
    ''' <param name="buttonCount">Số lượng nút của <paramref name="image"/>.</param>
    ''' <param name="cornerSize">Kích thước của góc.</param>
    ''' <param name="centerIndex">Chỉ số tại <paramref name="image"/> của phần giữa.</param>
    ''' <param name="topIndex">Chỉ số tại <paramref name="image"/> của phần trên.</param>
    ''' <param name="bottomIndex">Chỉ số tại <paramref name="image"/> của phần dưới.</param>
    ''' <param name="leftIndex">Chỉ số tại <paramref name="image"/> của phần trái.</param>
    ''' <param name="rightIndex">Chỉ số tại <paramref name="image"/> của phần phải.</param>
    Public Sub New(ByVal image As Image, ByVal buttonCount As Integer, ByVal cornerSize As Integer, ByVal centerIndex As Integer, ByVal topIndex As Integer, ByVal bottomIndex As Integer, ByVal leftIndex As Integer, ByVal rightIndex As Integer)
        Me._sourceImage = image
        Me._buttonCount = buttonCount
        Me._cornerSize = cornerSize

        Me._centerIndex = centerIndex
        Me._topIndex = topIndex
        Me._bottomIndex = bottomIndex
        Me._leftIndex = leftIndex
        Me._rightIndex = rightIndex
        'Các góc dùng lại các chỉ số trên.
        Me._topLeftIndex = centerIndex
        ' With this constructor, the corners reuse the other indices in the order center, left,
        ' right, center. For Blue (center 3, left 1, right 2), that gives top-left 3, top-right
        ' 1, bottom-left 2 and bottom-right 3.
        Me._topRightIndex = leftIndex
        Me._bottomLeftIndex = rightIndex
        Me._bottomRightIndex = centerIndex

        Me.SplitImage()
    End Sub

    ''' <summary>
    ''' Khởi tạo một <see cref="ButtonSkin"/> như ý.
    ''' </summary>
    ''' <param name="image">Hình ảnh sẽ được dùng.</param>
    ''' <param name="buttonCount">Số lượng nút của <paramref name="image"/>.</param>
    ''' <param name="cornerSize">Kích thước của góc.</param>
    ''' <param name="centerIndex">Chỉ số tại <paramref name="image"/> của phần giữa.</param>
    ''' <param name="topIndex">Chỉ số tại <paramref name="image"/> của phần trên.</param>
    ''' <param name="bottomIndex">Chỉ số tại <paramref name="image"/> của phần dưới.</param>
    ''' <param name="leftIndex">Chỉ số tại <paramref name="image"/> của phần trái.</param>
    ''' <param name="rightIndex">Chỉ số tại <paramref name="image"/> của phần phải.</param>
    ''' <param name="topLeftIndex">Chỉ số tại <paramref name="image"/> của góc trên trái.</param>
    ''' <param name="topRightIndex">Chỉ số tại <paramref name="image"/> của góc trên phải.</param>
    ''' <param name="bottomLeftIndex">Chỉ số tại <paramref name="image"/> của góc dưới trái.</param>
    ''' <param name="bottomRightIndex">Chỉ số tại <paramref name="image"/> của góc dưới phải.</param>
    Public Sub New(ByVal image As Image, ByVal buttonCount As Integer, ByVal cornerSize As Integer, ByVal centerIndex As Integer, ByVal topIndex As Integer, ByVal bottomIndex As Integer, ByVal leftIndex As Integer, ByVal rightIndex As Integer, _
                   ByVal topLeftIndex As Integer, ByVal topRightIndex As Integer, ByVal bottomLeftIndex As Integer, ByVal bottomRightIndex As Integer)
        Me._sourceImage = image
        Me._buttonCount = buttonCount
        Me._cornerSize = cornerSize
        Me._centerIndex = centerIndex
        Me._topIndex = topIndex
        Me._bottomIndex = bottomIndex
        Me._leftIndex = leftIndex
        Me._rightIndex = rightIndex
        Me._topLeftIndex = topLeftIndex
        Me._topRightIndex = topRightIndex
        Me._bottomLeftIndex = bottomLeftIndex
        Me._bottomRightIndex = bottomRightIndex

        Me.SplitImage()
    End Sub


    'Khai báo các đối tượng Static, để nhận Preloaded.
    Private Shared _blue, _green, _office As ButtonSkin

    ''' <summary>
    ''' Truy xuất đối tượng Static và là Preloaded của <see cref="ButtonSkin"/>.
    ''' </summary>
    ''' <param name="preset">Đối tượng sẽ trả về.</param>
    ''' <returns>Đối tượng cụ thể.</returns>
    Public Shared ReadOnly Property Preloaded(ByVal preset As SkinPreset) As ButtonSkin
        Get
            Select Case preset
                Case SkinPreset.Blue
                    ' Each style is built once, on first request, and the same instance is
                    ' returned afterwards. Every caller shares it, so disposing it or calling
                    ' RenderParts on it affects all of them.
                    If _blue Is Nothing Then _blue = New ButtonSkin(Resources2.ButtonBlueImage, 5, 3, 3, 0, 4, 1, 2)
                    Return _blue

                Case SkinPreset.Green
                    If _green Is Nothing Then _green = New ButtonSkin(Resources2.ButtonGreenImage, 5, 3, 3, 4, 1, 2, 0)
                    Return _green

                Case SkinPreset.Office
                    If _office Is Nothing Then _office = New ButtonSkin(Resources2.ButtonOfficeImage, 5, 2, 0, 3, 3, 1, 2)
                    Return _office

                Case Else
                    Return Nothing
            End Select
        End Get
    End Property
#End Region


    'Khai báo các đối tượng không Static.
    ''' <summary>
    ''' Trả về một <see cref="ButtonSkin"/> mới như ý.
    ''' </summary>
    ''' <param name="preset">Đối tượng sẽ trả về.</param>
    ''' <returns>Đối tượng cụ thể.</returns>
    Public Shared Function Create(ByVal preset As SkinPreset) As ButtonSkin
        Select Case preset
            Case SkinPreset.Blue
                ' Unlike Preloaded, every call builds a new instance, and the caller owns it.
                ' Argument order: image, button count, corner size, then the center, top, bottom,
                ' left and right indices.
                Return New ButtonSkin(Resources2.ButtonBlueImage, 5, 3, 3, 0, 4, 1, 2)

            Case SkinPreset.Green
                Return New ButtonSkin(Resources2.ButtonGreenImage, 5, 3, 3, 4, 1, 2, 0)

            Case SkinPreset.Office
                Return New ButtonSkin(Resources2.ButtonOfficeImage, 5, 2, 0, 3, 3, 1, 2)

            Case Else
                Return Nothing
        End Select
    End Function


#Region "Bố cục và cắt"
    ''' <summary>
    ''' Xác định hình ảnh sẽ được sử dụng.
    ''' </summary>
    ''' <returns>Hình ảnh được sử dụng.</returns>
    Public Property SourceImage() As Image
        Get
            Return Me._sourceImage
        End Get
        Set(ByVal value As Image)
            Me._sourceImage = value
            ' The image is split before the event is raised, so handlers see the new parts.
            Me.SplitImage()

            'Kích hoạt sự kiện thay đổi khi thay đổi hình ảnh.
            RaiseEvent ImageChanged()
        End Set
    End Property

    ''' <summary>
    ''' Cắt <see cref="SourceImage"/> thành các phần.
    ''' </summary>
    Private Sub SplitImage()
        Dim index As Integer = 0
        ' Disposes the previous slices before re-slicing. This also runs when the new source is
        ' Nothing, so clearing SourceImage empties every part.
        Do
            If Me._parts(index) IsNot Nothing Then
                Me._parts(index).Dispose()
                Me._parts(index) = Nothing
            End If
            index += 1
        Loop Until index > 8

        If Me._sourceImage Is Nothing Then
            Return
        End If

        Dim width, height As Integer
        width = Me._sourceImage.Width
        ' Integer division: each button band is the strip height divided by the count. Example: a
        ' 103px strip with 5 buttons gives 20px bands, and the last 3 rows are never used.
        ' buttonCount must be greater than zero here.
        height = Me._sourceImage.Height \ Me._buttonCount
        Dim buttons As New List(Of Image)(Me._buttonCount)
        Dim canvas As Graphics = Nothing

        'Cắt hình ảnh thành từng nút.
        For index = 0 To Me._buttonCount - 1
            Dim button As New Bitmap(width, height, PixelFormat.Format32bppArgb)
            'Vẽ ra.
            canvas = Graphics.FromImage(button)
            ' Band index i covers source rows i*height to (i+1)*height-1. Example: index 2 with
            ' 20px bands covers rows 40 to 59.
            canvas.DrawImage(Me._sourceImage, New Rectangle(0, 0, width, height), New Rectangle(0, index * height, width, height), GraphicsUnit.Pixel)
            canvas.Dispose()
            'Thêm vào, lưu trữ.
            buttons.Add(button)
        Next

        'Gán các nút cho từng phần.
        If Me._topIndex > -1 AndAlso Me._topIndex < buttons.Count Then
            Me.Parts(SkinPart.Top) = buttons(Me._topIndex)
        End If
        If Me._bottomIndex > -1 AndAlso Me._bottomIndex < buttons.Count Then
            Me.Parts(SkinPart.Bottom) = buttons(Me._bottomIndex)
        End If
        If Me._leftIndex > -1 AndAlso Me._leftIndex < buttons.Count Then
            Me.Parts(SkinPart.Left) = buttons(Me._leftIndex)
        End If
        If Me._rightIndex > -1 AndAlso Me._rightIndex < buttons.Count Then
            Me.Parts(SkinPart.Right) = buttons(Me._rightIndex)
        End If

        If Me._centerIndex > -1 AndAlso Me._centerIndex < buttons.Count Then
            Me.Parts(SkinPart.Center) = buttons(Me._centerIndex)
        End If
        If Me._topLeftIndex > -1 AndAlso Me._topLeftIndex < buttons.Count Then
            Me.Parts(SkinPart.TopLeft) = buttons(Me._topLeftIndex)
        End If
        If Me._topRightIndex > -1 AndAlso Me._topRightIndex < buttons.Count Then
            Me.Parts(SkinPart.TopRight) = buttons(Me._topRightIndex)
        End If
        If Me._bottomLeftIndex > -1 AndAlso Me._bottomLeftIndex < buttons.Count Then
            Me.Parts(SkinPart.BottomLeft) = buttons(Me._bottomLeftIndex)
        End If
        If Me._bottomRightIndex > -1 AndAlso Me._bottomRightIndex < buttons.Count Then
            Me.Parts(SkinPart.BottomRight) = buttons(Me._bottomRightIndex)
        End If

        ' PartSize is the size of one band, whichever parts have a band assigned.
        Me._partSize = New Size(width, height)
    End Sub


    ''' <summary>
    ''' Vẽ lại từng phần theo kích cỡ được chỉ định và lưu trữ kết quả thay cho phần đó.
    ''' </summary>
    ''' <param name="size">Kích cỡ đơn của một phần.</param>
    Public Sub RenderParts(ByVal size As Size)
        Dim height As Integer
        Dim width = size.Width
        height = size.Height
        Dim bitmap As Bitmap
        Dim oldParts As Image() = CType(Me._parts.Clone(), Image())

        For Each part As SkinPart In [Enum].GetValues(GetType(SkinPart))
            ' Each part is replaced by a bitmap pre-stretched to this size, so later draws at the
            ' same size take the fast path. An empty part still gets a blank transparent bitmap.
            ' The originals come back only when SplitImage runs again.
            bitmap = New Bitmap(width, height, PixelFormat.Format32bppArgb)
            Using canvas As Graphics = Graphics.FromImage(bitmap)
                Me.DrawStretched(canvas, New Rectangle(0, 0, width, height), part)
                'Lưu trữ nó lại.
                Me.Parts(part) = bitmap
            End Using
        Next
        ' The replaced parts are freed once all are drawn, since several parts can share a band.
        For Each oldPart As Image In oldParts
            If oldPart IsNot Nothing Then oldPart.Dispose()
        Next
    End Sub
#End Region

#Region "Số lượng nút"
    ''' <summary>
    ''' Trả về hoặc xác định số lượng nút của <see cref="SourceImage"/>.
    ''' </summary>
    Public Property ButtonCount() As Integer
        Get
            Return Me._buttonCount
        End Get
        Set(ByVal value As Integer)
            ' An unchanged value returns before validation, so assigning the current value never
            ' throws and never re-splits.
            If Me._buttonCount = value Then
                Return
            End If
            ' Zero would make the band height in SplitImage a division by zero.
            If value <= 0 Then
                Throw New ArgumentException("ButtonCount must be large than 0")
            End If

            Me._buttonCount = value
            Me.SplitImage()

            'Kích hoạt thay đổi.
            RaiseEvent ImageChanged()
        End Set
    End Property

    ''' <summary>
    ''' Trả về hoặc xác định kích thước góc dùng khi vẽ co giãn.
    ''' </summary>
    Public Property CornerSize() As Integer
        Get
            Return Me._cornerSize
        End Get
        Set(ByVal value As Integer)
            ' The corner size is only read while drawing, so no re-split is needed.
            Me._cornerSize = value

            'Kích hoạt thay đổi.
            RaiseEvent ImageChanged()
        End Set
    End Property

    ''' <summary>
    ''' Trả về kích cỡ của một phần sau khi cắt.
    ''' </summary>
    Public ReadOnly Property PartSize() As Size
        Get
            Return Me._partSize
        End Get
    End Property
#End Region

#Region "Các thuộc tính chỉ số"
    ''' <summary>
    ''' Chỉ số nút tại <see cref="SourceImage"/> dùng cho phần giữa.
    ''' </summary>
    Public Property CenterIndex() As Integer
        Get
            Return Me._centerIndex
        End Get
        Set(ByVal value As Integer)
            Me._centerIndex = value
            Me.SplitImage()
            RaiseEvent ImageChanged()
        End Set
    End Property

    ''' <summary>
    ''' Chỉ số nút tại <see cref="SourceImage"/> dùng cho phần trên.
    ''' </summary>
    Public Property TopIndex() As Integer
        Get
            Return Me._topIndex
        End Get
        Set(ByVal value As Integer)
            Me._topIndex = value
            Me.SplitImage()
            RaiseEvent ImageChanged()
        End Set
    End Property

    ''' <summary>
    ''' Chỉ số nút tại <see cref="SourceImage"/> dùng cho phần dưới.
    ''' </summary>
    Public Property BottomIndex() As Integer
        Get
            Return Me._bottomIndex
        End Get
        Set(ByVal value As Integer)
            Me._bottomIndex = value
            Me.SplitImage()
            RaiseEvent ImageChanged()
        End Set
    End Property

    ''' <summary>
    ''' Chỉ số nút tại <see cref="SourceImage"/> dùng cho phần trái.
    ''' </summary>
    Public Property LeftIndex() As Integer
        Get
            Return Me._leftIndex
        End Get
        Set(ByVal value As Integer)
            Me._leftIndex = value
            Me.SplitImage()
            RaiseEvent ImageChanged()
        End Set
    End Property

    ''' <summary>
    ''' Chỉ số nút tại <see cref="SourceImage"/> dùng cho phần phải.
    ''' </summary>
    Public Property RightIndex() As Integer
        Get
            Return Me._rightIndex
        End Get
        Set(ByVal value As Integer)
            Me._rightIndex = value
            Me.SplitImage()
            RaiseEvent ImageChanged()
        End Set
    End Property

    ''' <summary>
    ''' Chỉ số nút tại <see cref="SourceImage"/> dùng cho góc trên trái.
    ''' </summary>
    Public Property TopLeftIndex() As Integer
        Get
            Return Me._topLeftIndex
        End Get
        Set(ByVal value As Integer)
            Me._topLeftIndex = value
            Me.SplitImage()
            RaiseEvent ImageChanged()
        End Set
    End Property

    ''' <summary>
    ''' Chỉ số nút tại <see cref="SourceImage"/> dùng cho góc trên phải.
    ''' </summary>
    Public Property TopRightIndex() As Integer
        Get
            Return Me._topRightIndex
        End Get
        Set(ByVal value As Integer)
            Me._topRightIndex = value
            Me.SplitImage()
            RaiseEvent ImageChanged()
        End Set
    End Property

    ''' <summary>
    ''' Chỉ số nút tại <see cref="SourceImage"/> dùng cho góc dưới trái.
    ''' </summary>
    Public Property BottomLeftIndex() As Integer
        Get
            Return Me._bottomLeftIndex
        End Get
        Set(ByVal value As Integer)
            Me._bottomLeftIndex = value
            Me.SplitImage()
            RaiseEvent ImageChanged()
        End Set
    End Property

    ''' <summary>
    ''' Chỉ số nút tại <see cref="SourceImage"/> dùng cho góc dưới phải.
    ''' </summary>
    Public Property BottomRightIndex() As Integer
        Get
            Return Me._bottomRightIndex
        End Get
        Set(ByVal value As Integer)
            Me._bottomRightIndex = value
            Me.SplitImage()
            RaiseEvent ImageChanged()
        End Set
    End Property
#End Region

#Region "Vẽ"
    ''' <summary>
    ''' Vẽ một phần lên vùng được chỉ định, giữ nguyên các góc và co giãn phần còn lại.
    ''' </summary>
    ''' <param name="g">Đối tượng Graphics sẽ vẽ.</param>
    ''' <param name="bounds">Vùng được vẽ ra.</param>
    ''' <param name="part">Phần sẽ được vẽ.</param>
    Public Sub DrawStretched(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal part As SkinPart)
        Dim partImage = Me.Parts(part)
        If partImage Is Nothing Then
            Return
        End If

        'Dùng nó để đa luồng.
        SyncLock partImage
            ' A pre-rendered part the exact size of the bounds is drawn as is, skipping the
            ' nine-slice pass. This is the path RenderParts sets up.
            If bounds.Size = partImage.Size Then
                g.DrawImage(partImage, bounds)
                Return
            End If

            'Sắp xếp các biến tạm.
            Dim height, imageHeight, imageWidth, width, left, top As Integer
            imageWidth = partImage.Width
            imageHeight = partImage.Height
            width = bounds.Width
            height = bounds.Height
            left = bounds.X
            top = bounds.Y

            'Các góc.
            g.DrawImage(partImage, New Rectangle(left, top, Me._cornerSize, Me._cornerSize), New Rectangle(0, 0, Me._cornerSize, Me._cornerSize), GraphicsUnit.Pixel)
            g.DrawImage(partImage, New Rectangle(left, top + height - Me._cornerSize, Me._cornerSize, Me._cornerSize), New Rectangle(0, imageHeight - Me._cornerSize, Me._cornerSize, Me._cornerSize), GraphicsUnit.Pixel)
            g.DrawImage(partImage, New Rectangle(left + width - Me._cornerSize, top, Me._cornerSize, Me._cornerSize), New Rectangle(imageWidth - Me._cornerSize, 0, Me._cornerSize, Me._cornerSize), GraphicsUnit.Pixel)
            g.DrawImage(partImage, New Rectangle(left + width - Me._cornerSize, top + height - Me._cornerSize, Me._cornerSize, Me._cornerSize), New Rectangle(imageWidth - Me._cornerSize, imageHeight - Me._cornerSize, Me._cornerSize, Me._cornerSize), GraphicsUnit.Pixel)

            'Các cạnh.
            DrawScaled(g, partImage, New Rectangle(left + Me._cornerSize, top, width - (2 * Me._cornerSize), Me._cornerSize), New Rectangle(Me._cornerSize, 0, imageWidth - (2 * Me._cornerSize), Me._cornerSize))
            DrawScaled(g, partImage, New Rectangle(left, top + Me._cornerSize, Me._cornerSize, height - (2 * Me._cornerSize)), New Rectangle(0, Me._cornerSize, Me._cornerSize, imageHeight - (2 * Me._cornerSize)))

            DrawScaled(g, partImage, New Rectangle(left + Me._cornerSize, top + height - Me._cornerSize, width - (2 * Me._cornerSize), Me._cornerSize), New Rectangle(Me._cornerSize, imageHeight - Me._cornerSize, imageWidth - (2 * Me._cornerSize), Me._cornerSize))
            DrawScaled(g, partImage, New Rectangle(left + width - Me._cornerSize, top + Me._cornerSize, Me._cornerSize, height - (2 * Me._cornerSize)), New Rectangle(imageWidth - Me._cornerSize, Me._cornerSize, Me._cornerSize, imageHeight - (2 * Me._cornerSize)))

            'Phần giữa.
            DrawScaled(g, partImage, New Rectangle(left + Me._cornerSize, top + Me._cornerSize, width - (2 * Me._cornerSize), height - (2 * Me._cornerSize)), New Rectangle(Me._cornerSize, Me._cornerSize, imageWidth - (2 * Me._cornerSize), imageHeight - (2 * Me._cornerSize)))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Draws the src area of image stretched over dest, given as three corner points: with the
    ''' rectangle form, Mono's GDI+ drops the stretch along one axis when the other is drawn at its
    ''' own size, as it is for every edge (and for the center when only one side changes).
    ''' </summary>
    Private Shared Sub DrawScaled(ByVal g As Graphics, ByVal image As Image, ByVal dest As Rectangle, ByVal src As Rectangle)
        g.DrawImage(image, New Point() {dest.Location, New Point(dest.Right, dest.Top), New Point(dest.Left, dest.Bottom)}, src, GraphicsUnit.Pixel)
    End Sub

    ''' <summary>
    ''' Vẽ một phần lên vùng được chỉ định.
    ''' </summary>
    ''' <param name="g">Đối tượng Graphics sẽ vẽ.</param>
    ''' <param name="bounds">Vùng được vẽ ra.</param>
    ''' <param name="part">Phần sẽ được vẽ.</param>
    Public Sub DrawPart(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal part As SkinPart)
        Dim partImage = Me.Parts(part)
        If partImage Is Nothing Then
            Return
        End If

        'Dùng nó để đa luồng.
        SyncLock partImage
            ' Stretches the whole part, corners included.
            g.DrawImage(partImage, bounds)
        End SyncLock
    End Sub
#End Region

#Region "Collection Items"
    ''' <summary>
    ''' Truy xuất hoặc gán hình ảnh của một phần.
    ''' </summary>
    ''' <param name="part">Phần cần truy xuất.</param>
    Public Property Parts(ByVal part As SkinPart) As Image
        Get
            ' Parts are indexed by the integer value of SkinPart. The stored image is later
            ' disposed by SplitImage, RenderParts and Dispose, so an image assigned here becomes
            ' owned by this object. Assigning raises no ImageChanged.
            Return Me._parts(part)
        End Get
        Set(ByVal value As Image)
            Me._parts(part) = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Tạo bản sao của <see cref="ButtonSkin"/> hiện hành.
    ''' </summary>
    ''' <returns><see cref="ButtonSkin"/> đã sao chép đầy đủ.</returns>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The clone shares the source image reference but slices its own part bitmaps. Results of
        ' RenderParts are not carried over.
        Return New ButtonSkin(Me._sourceImage, Me._buttonCount, Me._cornerSize, Me._centerIndex, Me._topIndex, _
                        Me._bottomIndex, Me._leftIndex, Me._rightIndex, Me._topLeftIndex, Me._topRightIndex, Me._bottomLeftIndex, Me._bottomRightIndex)
    End Function


    ''' <summary>
    ''' Giải phóng tài nguyên do <see cref="ButtonSkin"/> sử dụng.
    ''' </summary>
    ''' <param name="disposing">Chỉ ra có giải phóng tài nguyên được quản lý hay không.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only the sliced parts are disposed. The source image is left to whoever supplied it.
        If disposing = True AndAlso Me._parts IsNot Nothing Then
            For Each part As Image In Me._parts
                If part IsNot Nothing Then part.Dispose()
            Next
            Me._parts = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
