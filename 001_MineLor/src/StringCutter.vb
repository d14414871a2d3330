''' <summary>
''' Cung cấp các phương tiện để xử lý chuỗi.
''' </summary>
<HideModuleName()> _
Public Module StringCutter
    ''' <summary>
    ''' Cắt bỏ phần chuỗi kể từ ký tự null đầu tiên.
    ''' </summary>
    ''' <param name="value">Chuỗi sẽ được xử lý.</param>
    ''' <returns>Chuỗi đã được xử lý.</returns>
    <System.Runtime.CompilerServices.Extension(), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function StripAfterSeparator(ByVal value As String) As String
        ' Everything from the first AppEnvironment.NullChar onward is dropped. Example: "abc" &
        ' NullChar & "xyz" becomes "abc". A string without one comes back unchanged.
        Dim index As Integer = value.IndexOf(AppEnvironment.NullChar)
        If index < 0 Then Return value

        Return value.Remove(index)
    End Function
End Module
