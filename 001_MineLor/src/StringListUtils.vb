''' <summary>
''' Cung cấp các mở rộng cho tập chuỗi.
''' </summary>
<HideModuleName()> _
Public Module StringListUtils
    ''' <summary>
    ''' Kiểm tra sự hiện diện của một chuỗi giá trị trong tập, không phân biệt hoa thường.
    ''' </summary>
    ''' <param name="values">Tập sử dụng.</param>
    ''' <param name="value">Giá trị sử dụng.</param>
    ''' <returns>Trả về <c>True</c> nếu <paramref name="values"/> có chứa <paramref name="value"/> ngược lại trả về <c>False</c>.</returns>
    <System.Runtime.CompilerServices.Extension()> _
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function ContainsIgnoreCase(ByVal values As IEnumerable(Of String), ByVal value As String) As Boolean
        For Each x In values
            ' Ignores case under the current culture. An empty sequence returns False.
            If String.Compare(x, value, True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Truy xuất giá trị tham số dạng "tên:giá trị" từ tập.
    ''' </summary>
    ''' <typeparam name="TValue">Kiểu giá trị trả về.</typeparam>
    ''' <param name="values">Tập sử dụng.</param>
    ''' <param name="name">Tên của giá trị tham chiếu.</param>
    ''' <param name="defaultValue">Kết quả trả về nếu không có giá trị nào hoặc không chuyển đổi được.</param>
    ''' <returns>Giá trị tham số.</returns>
    <System.Runtime.CompilerServices.Extension()> _
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function GetPrefixedValue(Of TValue)(ByVal values As IEnumerable(Of String), ByVal name As String, ByVal defaultValue As TValue) As TValue
        For Each x In values
            ' The name prefix is matched ignoring case, and the first matching entry wins. If its
            ' conversion fails, defaultValue is returned without looking at later entries. Only
            ' the text after the first colon is used, so "size:10:20" yields "10:20".
            If x.StartsWith(name & ":", StringComparison.CurrentCultureIgnoreCase) Then
                Try
                    Return CType(CObj(x.Substring((x.IndexOf(":"c) + 1))), TValue)
                Catch
                    Return defaultValue
                End Try
            End If
        Next
        Return defaultValue
    End Function
End Module
