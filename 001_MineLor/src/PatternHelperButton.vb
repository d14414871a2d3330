''' <summary>
'''  Nút bấm tạo thêm nhiều biểu thức chính qui
''' </summary>
<System.ComponentModel.DefaultEvent("ExpressionSeleted")> _
Public NotInheritable Class PatternHelperButton
    Inherits ComponentFactory.Krypton.Toolkit.KryptonButton

#Region "Sự kiện liên quan đến việc chọn mẫu"
    Public Event ExpressionSeleted As ExpressionSelectedHandler
#End Region

#Region "Quyền hạn"
    Public Enum PatternKind
        Wildcard = 0
        Regex = 1
    End Enum
#End Region

    ''' <summary>
    ''' e is the snippet with spaces removed; SelectionOffset is the caret position inside it, or
    ''' -1.
    ''' </summary>
    Public Delegate Sub ExpressionSelectedHandler(ByVal sender As Object, ByVal e As String, ByVal SelectionOffset As Integer)

#Region "Thuộc tính  chính"

    ' Cấp độ cho phép hiển thị mẫu Biểu thức chính qui nào
    Private patternModeValue As PatternKind = PatternKind.Wildcard

    ' ContextMenu cho mỗi nút bấm
    Private WithEvents ctxExpression As ContextMenuStrip

    ' Textbox biểu thức regular expression 
    Private targetTextBoxValue As TextBox
#End Region

    ''' <summary>
    ''' Khởi tạo nút bấm
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ctxExpression = New ContextMenuStrip
        Me.Size = New Size(24, 24)
        ' Filled for the default Wildcard mode, so the menu has items before PatternMode is ever
        ' set.
        BuildPatternMenu()
    End Sub

    ''' <summary>
    '''  Vẽ nút bấm
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

#Region "Thuộc tính"

    ''' <summary>
    ''' Đặt lại các mẫu Biểu thức chính quy nào được hiển thị
    ''' </summary>
    Public Property PatternMode() As PatternKind
        Get
            Return patternModeValue
        End Get
        Set(ByVal value As PatternKind)
            If patternModeValue = value Then Return
            patternModeValue = value
            BuildPatternMenu()
        End Set
    End Property

    ''' <summary>
    ''' Textbox chứa chuỗi Biểu thức chính qui của các ô nhập liệu
    ''' </summary>
    Public Property TargetTextBox() As TextBox
        Get
            Return targetTextBoxValue
        End Get
        Set(ByVal value As TextBox)
            targetTextBoxValue = value
        End Set
    End Property

#End Region

#Region "Tạo các mẫu biểu thức chính quy"

    ''' <summary>
    '''  Lắp ráp nội dung mẫu phù hợp với quyền hạn
    ''' </summary>
    Private Sub BuildPatternMenu()
        ' Cleared first so a mode change replaces the items instead of appending to them.
        ctxExpression.Items.Clear()

        Select Case patternModeValue
            Case PatternKind.Wildcard
                AddPattern("*  Zero or more", "*")
                AddPattern("?  Any single character", "?")
                AddPattern("#  Any single digit", "#")
                AddPattern("[ ]  Any one character in set", "[ ]")
                AddPattern("[! ]  Any one character not in set", "[! ]")
                AddPattern("\  Escape special charater", "\")

            Case PatternKind.Regex
                AddPattern(".  Any character", ".")                         ' Tất cả các kí tự
                AddPattern("*  Zero or more", "*")
                AddPattern("+  One or more", "+")                           ' Ít nhất một kí tự trước đó
                AddSeparator()
                AddPattern("^  Begin of line", "^")                         ' Đầu dòng
                AddPattern("$  End of line", "$")                           ' Cuối dòng
                AddPattern("<  Begin of word", "<")                         ' Đầu từ
                AddPattern(">  End of word", ">")                           ' Cuối từ
                AddPattern("\n  Line break", "\n")
                AddSeparator()
                AddPattern("[ ]  Any one character in set", "[ ]")         ' Một kí tự trong mẫu []
                AddPattern("[^ ]  Any one character not in set", "[^ ]")    ' Một kí tự ngoài mẫu []
                AddPattern("|  Or", "|")                                    ' Kí tự hoặc trong biểu thức hoặc
                AddPattern("\  Escape special charater", "\")              ' Chuyển thành kí tự thông thường 
                AddPattern("{ }  Tag expression", "{ }")                   ' Đánh dấu biểu thức
                AddSeparator()
                AddPattern(":q  Quoted string", ":q")               'Dữ liệu dạng chuỗi trong dấu văn phạm
                AddPattern(":b  Space or Tab", ":b")                 'Dữ liệu dạng khoảng cách hoặc tab
                AddPattern(":z  Integer", ":z")                     ' Dữ liệu dạng số
        End Select
    End Sub

    ''' <summary>
    '''   Thêm cho ContexMenu vùng phân cách các nhóm các mẫu
    ''' </summary>
    Private Sub AddSeparator()
        ctxExpression.Items.Add(New ToolStripSeparator)
    End Sub

    ''' <summary>
    '''   Thêm cho ContextMenu một phần tử
    ''' </summary>
    ''' <param name="text"></param> Phần tử mẫu hiển thị
    ''' <param name="Value"></param> Nội dung của mẫu 
    Private Sub AddPattern(ByVal [text] As String, ByVal Value As String)
        Dim vExpr As New ToolStripMenuItem([text])
        ' The label is only displayed; the Tag holds the snippet that gets pasted.
        vExpr.Tag = Value
        ctxExpression.Items.Add(vExpr)
    End Sub

#End Region

    ''' <summary>
    '''  Xử lí sự kiện hiển thị Context khi click vào nút bấm
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
        ' Opens the menu at the button's top-right corner, beside the button rather than over it.
        ctxExpression.Show(Me, Me.Width, 0)
    End Sub

    Private Sub ctxExpression_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ctxExpression.ItemClicked
        Dim vExpr As String = e.ClickedItem.Tag
        ' Separators carry no Tag, so clicking one pastes nothing and raises no event.
        If String.IsNullOrEmpty(vExpr) Then Return
        ' A space in a snippet marks where the caret goes: "[ ]" gives offset 1, pastes "[]" and
        ' leaves the caret between the brackets; "[! ]" gives 2, after the "!". No space gives -1.
        Dim vOff As Integer = vExpr.IndexOf(" ") ' Cắt bỏ chuỗi trắng

        If vOff >= -1 Then
            vExpr = vExpr.Replace(" ", "")
        End If

        If targetTextBoxValue IsNot Nothing Then
            If vOff > -1 Then
                ' Read before Paste, which replaces the selection and moves the caret past the
                ' inserted text.
                Dim selectionStart As Integer = targetTextBoxValue.SelectionStart
                targetTextBoxValue.Paste(vExpr)
                targetTextBoxValue.SelectionStart = selectionStart + vOff
            Else : targetTextBoxValue.Paste(vExpr)
            End If

            ' Puts focus back in the text box after the menu closes so typing continues there.
            targetTextBoxValue.Select()
            targetTextBoxValue.Focus()
        End If

        ' Raised even when no target text box is set; the offset is -1 for snippets without a
        ' space.
        RaiseEvent ExpressionSeleted(Me, vExpr, vOff)
    End Sub


End Class
