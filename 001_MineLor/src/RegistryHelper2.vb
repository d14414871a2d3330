Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.IO

''' <summary>
''' Cung cấp các tính năng mở rộng cho lớp <see cref="RegistryKey"/>.
''' </summary>
<HideModuleName()> _
Public Module RegistryHelper2

#Region "Thao tác với dữ liệu"
    ''' <summary>
    ''' Xóa tất cả các giá trị có trong khóa.
    ''' </summary>
    ''' <param name="key">Khóa sẽ xóa các giá trị.</param>
    <System.Runtime.CompilerServices.Extension(), _
    System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Sub DeleteValues(ByVal key As RegistryKey)
        ' GetValueNames returns a snapshot, so deleting inside the loop is allowed. The key must
        ' be opened writable.
        For Each name In key.GetValueNames
            key.DeleteValue(name)
        Next
    End Sub

    ''' <summary>
    ''' Xóa tất cả các khóa con của <paramref name="key"/>.
    ''' </summary>
    ''' <param name="key">Khóa sẽ xóa các khóa con.</param>
    <System.Runtime.CompilerServices.Extension(), _
    System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Sub DeleteSubKeys(ByVal key As RegistryKey)
        For Each name In key.GetSubKeyNames
            ' Removes each subkey with all its descendants. The key itself remains.
            key.DeleteSubKeyTree(name)
        Next
    End Sub

    ''' <summary>
    ''' Truy xuất một giá trị kiểu <typeparamref name="T"/>, trả về giá trị mặc định của kiểu nếu không có.
    ''' </summary>
    ''' <typeparam name="T">Kiểu sẽ nhận vào giá trị.</typeparam>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="name">Tên của giá trị cần truy xuất.</param>
    <System.Runtime.CompilerServices.Extension(), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function GetValue(Of T)(ByVal key As RegistryKey, ByVal name As String) As T
        ' Nothing becomes the default of T, for example 0 for Integer.
        Return RegistryHelper2.GetValue(Of T)(key, name, Nothing)
    End Function

    ''' <summary>
    ''' Truy xuất một giá trị kiểu <typeparamref name="T"/> từ <paramref name="key"/>.
    ''' Nếu giá trị này vắng mặt hoặc không chuyển đổi được thì <paramref name="defaultValue"/> được trả về.
    ''' </summary>
    ''' <typeparam name="T">Kiểu sẽ nhận vào giá trị.</typeparam>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="name">Tên của giá trị cần truy xuất.</param>
    ''' <param name="defaultValue">Thứ để trả về khi không có giá trị. Giá trị này có thể là <c>Nothing</c>.</param>
    <System.Runtime.CompilerServices.Extension(), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function GetValue(Of T)(ByVal key As RegistryKey, ByVal name As String, ByVal defaultValue As T) As T
        ' A missing value reads as Nothing and falls through to defaultValue.
        Dim value As Object = key.GetValue(name, Nothing)

        If value IsNot Nothing Then
            If TypeOf value Is T Then Return CType(value, T)

            'Thử chuyển đổi sang kiểu mong muốn.
            Try
                ' A conversion that fails is swallowed and defaultValue is returned.
                Return CType(value, T)
            Catch
            End Try
        End If

        Return defaultValue
    End Function

    ''' <summary>
    ''' Truy xuất một giá trị kiểu <typeparamref name="T"/> từ khóa con <paramref name="subKeyName"/>.
    ''' </summary>
    ''' <typeparam name="T">Kiểu sẽ nhận vào giá trị.</typeparam>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="subKeyName">Tên của khóa con.</param>
    ''' <param name="name">Tên của giá trị cần truy xuất.</param>
    ''' <param name="defaultValue">Thứ để trả về nếu khóa con hoặc giá trị không tồn tại.</param>
    <System.Runtime.CompilerServices.Extension(), _
         System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function GetValueFromSubKey(Of T)(ByVal key As RegistryKey, ByVal subKeyName As String, ByVal name As String, ByVal defaultValue As T) As T
        ' The subkey is opened read-only.
        key = key.OpenSubKey(subKeyName)

        If key Is Nothing Then
            Return defaultValue
        End If

        Return RegistryHelper2.GetValue(Of T)(key, name, defaultValue)
    End Function

    ''' <summary>
    ''' Truy xuất một giá trị kiểu <typeparamref name="T"/> nếu giá trị <paramref name="name"/> thuộc loại <paramref name="kind"/>. Ngược lại, trả về <paramref name="defaultValue"/>.
    ''' </summary>
    ''' <typeparam name="T">Kiểu sẽ nhận vào giá trị.</typeparam>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="name">Tên của giá trị cần truy xuất.</param>
    ''' <param name="kind">Loại giá trị phải mang.</param>
    ''' <param name="defaultValue">Thứ để trả về khi không có giá trị.</param>
    <System.Runtime.CompilerServices.Extension(), _
       System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function GetValueIfKind(Of T)(ByVal key As RegistryKey, ByVal name As String, ByVal kind As RegistryValueKind, ByVal defaultValue As T) As T
        ' The kind is checked first, so a value of another kind returns defaultValue even if it
        ' could be converted.
        If HasValueOfKind(key, name, kind) = True Then
            Return RegistryHelper2.GetValue(Of T)(key, name, defaultValue)
        End If

        Return defaultValue
    End Function

    ''' <summary>
    ''' Truy xuất giá trị <see cref="Integer"/>; nếu nằm ngoài phạm vi thì trả về <paramref name="defaultValue"/>.
    ''' </summary>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="name">Tên của giá trị cần truy xuất.</param>
    ''' <param name="defaultValue">Thứ trả về nếu giá trị không tồn tại hoặc nằm ngoài phạm vi.</param>
    ''' <param name="minimum">Giá trị tối tiểu.</param>
    ''' <param name="maximum">Giá trị tối đa.</param>
    <System.Runtime.CompilerServices.Extension(), _
      System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function GetIntValue(ByVal key As RegistryKey, ByVal name As String, ByVal defaultValue As Integer, ByVal minimum As Integer, ByVal maximum As Integer) As Integer
        ' defaultValue serves both as the missing-value result and as the out-of-range result.
        Return GetIntValueInRange(key, name, defaultValue, minimum, maximum, defaultValue)
    End Function

    ''' <summary>
    ''' Truy xuất giá trị <see cref="Integer"/>; nếu nằm ngoài phạm vi thì trả về <paramref name="outOfRangeValue"/>.
    ''' </summary>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="name">Tên của giá trị cần truy xuất.</param>
    ''' <param name="defaultValue">Thứ truy xuất nếu giá trị không tồn tại.</param>
    ''' <param name="minimum">Giá trị tối tiểu.</param>
    ''' <param name="maximum">Giá trị tối đa.</param>
    ''' <param name="outOfRangeValue">Thứ trả về nếu giá trị nằm ngoài phạm vi.</param>
    <System.Runtime.CompilerServices.Extension(), _
    System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function GetIntValueInRange(ByVal key As RegistryKey, ByVal name As String, ByVal defaultValue As Integer, ByVal minimum As Integer, ByVal maximum As Integer, ByVal outOfRangeValue As Integer) As Integer
        ' A missing value yields defaultValue, which is then range-checked too. Example: default
        ' 50, range 1 to 10, out-of-range 5 returns 5 when the value is missing.
        Dim value As Integer = RegistryHelper2.GetValue(Of Integer)(key, name, defaultValue)
        If value < minimum OrElse value > maximum Then
            Return outOfRangeValue
        End If
        Return value
    End Function
#End Region

#Region "Thao tác với giá trị"
    ''' <summary>
    ''' Kiểm tra một giá trị có tồn tại trong <paramref name="key"/> hay không.
    ''' </summary>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="name">Tên của giá trị cần kiểm tra.</param>
    <System.Runtime.CompilerServices.Extension(), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function ValueExists(ByVal key As RegistryKey, ByVal name As String) As Boolean
        Try
            ' GetValueKind throws IOException when the value does not exist (Mono answers Unknown
            ' instead). Other exceptions pass through.
            Dim kind As RegistryValueKind = key.GetValueKind(name)
            Return kind <> RegistryValueKind.Unknown OrElse key.GetValue(name) IsNot Nothing
        Catch ex As IOException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Kiểm tra loại của một giá trị.
    ''' </summary>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="name">Tên của giá trị cần kiểm tra.</param>
    ''' <param name="kind">Loại giá trị mong muốn.</param>
    ''' <returns>Trả về <c>True</c> nếu giá trị tồn tại và thuộc loại <paramref name="kind"/>.</returns>
    <System.Runtime.CompilerServices.Extension(), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function HasValueOfKind(ByVal key As RegistryKey, ByVal name As String, ByVal kind As RegistryValueKind) As Boolean
        Return HasValueOfKind(key, name, kind, False)
    End Function

    ''' <summary>
    ''' Kiểm tra loại của một giá trị.
    ''' </summary>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="name">Tên của giá trị cần kiểm tra.</param>
    ''' <param name="kind">Loại giá trị mong muốn.</param>
    ''' <param name="throwIfMissing">Chỉ thị phát sinh ngoại lệ nếu không tồn tại giá trị.</param>
    ''' <returns>Trả về <c>True</c> nếu giá trị tồn tại và thuộc loại <paramref name="kind"/>.</returns>
    <System.Runtime.CompilerServices.Extension(), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function HasValueOfKind(ByVal key As RegistryKey, ByVal name As String, ByVal kind As RegistryValueKind, ByVal throwIfMissing As Boolean) As Boolean
        Try
            Return key.GetValueKind(name) = kind
        Catch ex As IOException
            ' With throwIfMissing set, a missing value surfaces as IOException instead of False.
            If throwIfMissing Then Throw ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Kiểm tra một khóa con có tồn tại hay không.
    ''' </summary>
    ''' <param name="key">Khóa làm nguồn.</param>
    ''' <param name="subKeyName">Tên của khóa con cần kiểm tra.</param>
    <System.Runtime.CompilerServices.Extension(), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function SubKeyExists(ByVal key As RegistryKey, ByVal subKeyName As String) As Boolean
        Return Not (key.OpenSubKey(subKeyName) Is Nothing)
    End Function

    ''' <summary>
    ''' Đổi tên một giá trị.
    ''' </summary>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="oldName">Tên cũ của giá trị.</param>
    ''' <param name="newName">Tên mới của giá trị.</param>
    ''' <param name="overwrite">Nếu là <c>True</c> thì thay thế giá trị đã có tên <paramref name="newName"/>.</param>
    <System.Runtime.CompilerServices.Extension(), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Sub RenameValue(ByVal key As RegistryKey, ByVal oldName As String, ByVal newName As String, ByVal overwrite As Boolean)
        ' The copy is written before the old value is deleted. A failed write throws from
        ' WriteRawValue and leaves the old value in place. Raw bytes keep the data and its
        ' registry kind exactly as stored.
        If Not ValueExists(key, oldName) Then
            Throw New IOException("ValueName doesn't exist")
        End If

        If overwrite = False AndAlso ValueExists(key, newName) Then Throw New IOException("NewName has existed")

        Dim data() As Byte
        Dim kind As RegistryValueKind

        'Lấy giá trị để cho vào bộ nhớ trước.
        data = GetRawValue(key, oldName, kind)
        SetRawValue(key, newName, data, kind)

        ' Value names ignore case, so a new name that differs only in case is the same value.
        If Not String.Equals(oldName, newName, StringComparison.OrdinalIgnoreCase) Then key.DeleteValue(oldName)
    End Sub

#Region "Dữ liệu thô"
    ''' <summary>
    ''' Truy xuất dữ liệu của một giá trị ở dạng mảng byte.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension(), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Function GetRawValue(ByVal key As RegistryKey, ByVal name As String, ByRef kind As RegistryValueKind) As Byte()
        ' The key is reopened by its full path, so this key object's own access mode does not
        ' apply.
        Return ReadRawValue(key.Name, name, kind)
    End Function

    ''' <summary>
    ''' Truy xuất dữ liệu về giá trị của một mục.
    ''' </summary>
    ''' <param name="keyPath">Đường dẫn đến khóa.</param>
    ''' <param name="name">Tên của giá trị cần đọc.</param>
    ''' <param name="kind">Trả lại loại dữ liệu của <paramref name="name"/>.</param>
    ''' <returns>Một mảng các byte biểu diễn giá trị, hoặc <c>Nothing</c> nếu đọc thất bại.</returns>
    Public Function ReadRawValue(ByVal keyPath As String, ByVal name As String, ByRef kind As RegistryValueKind) As Byte()
        Const MOREDATA As Integer = 234   'Dữ liệu lớn hơn vùng đệm.

        Dim data As Byte()
        Dim size, result As Integer
        Dim handle As IntPtr = RegistryHelper.OpenKeyHandle(keyPath, RegistryAccess.Read)

        'Nhận về kích cỡ của dữ liệu.
        size = 0
        ' The first call passes no buffer and a size of 0, only to learn the data length and kind.
        ' The buffer is then sized to exactly that length. Example: a reported size of 12 gives a
        ' 12-byte array, and 0 gives an empty one.
        result = NativeRegistry.RegQueryValueEx(handle, name, IntPtr.Zero, kind, Nothing, size)

        Select Case result
            Case 0, MOREDATA
                data = New Byte(size - 1) {}
                result = NativeRegistry.RegQueryValueEx(handle, name, IntPtr.Zero, kind, data, size)
                ' If the data changed size between the two calls, the second query fails and
                ' Nothing is returned.
                NativeRegistry.RegCloseKey(handle)
                If result <> 0 Then Return Nothing
                Return data
        End Select
        NativeRegistry.RegCloseKey(handle)
        ' Any other result, such as a missing value, returns Nothing.
        Return Nothing
    End Function


    ''' <summary>
    ''' Ghi dữ liệu thô cho một giá trị.
    ''' </summary>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="name">Tên của giá trị cần lưu trữ.</param>
    ''' <param name="data">Giá trị dưới dạng mảng byte.</param>
    ''' <param name="kind">Loại của giá trị.</param>
    <System.Runtime.CompilerServices.Extension(), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Sub SetRawValue(ByVal key As RegistryKey, ByVal name As String, ByVal data() As Byte, ByVal kind As RegistryValueKind)
        WriteRawValue(key.Name, name, data, kind)
    End Sub

    ''' <summary>
    ''' Ghi dữ liệu thô cho một giá trị.
    ''' </summary>
    ''' <param name="keyPath">Đường dẫn đến khóa.</param>
    ''' <param name="name">Tên của giá trị cần lưu trữ.</param>
    ''' <param name="data">Giá trị dưới dạng mảng byte.</param>
    ''' <param name="kind">Loại của giá trị.</param>
    ''' <exception cref="Win32Exception">Một lỗi xảy ra khi ghi dữ liệu.</exception>
    Public Sub WriteRawValue(ByVal keyPath As String, ByVal name As String, ByVal data() As Byte, ByVal kind As RegistryValueKind)
        Dim handle As IntPtr = RegistryHelper.OpenKeyHandle(keyPath, RegistryAccess.Write)
        ' Any non-zero result is raised as Win32Exception carrying that code. data must not be
        ' Nothing.
        Dim result As Integer = NativeRegistry.RegSetValueEx(handle, name, 0, kind, data, data.Length)
        NativeRegistry.RegCloseKey(handle)
        If result <> 0 Then Throw New Win32Exception(result)
    End Sub
#End Region

    ''' <summary>
    ''' Lưu trữ một giá trị vào khóa con, tạo khóa con nếu cần.
    ''' </summary>
    ''' <param name="key">Khóa được sử dụng.</param>
    ''' <param name="subKeyName">Tên của khóa con.</param>
    ''' <param name="name">Tên của giá trị.</param>
    ''' <param name="value">Giá trị cần lưu trữ.</param>
    <System.Runtime.CompilerServices.Extension(), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Sub SetValueInSubKey(ByVal key As RegistryKey, ByVal subKeyName As String, ByVal name As String, ByVal value As Object)
        ' CreateSubKey opens an existing subkey or creates it, writable either way. SetValue
        ' infers the registry kind from the .NET type of value.
        key = key.CreateSubKey(subKeyName)
        If key IsNot Nothing Then 'Nếu khóa được nhận về thành công.
            key.SetValue(name, value)
        End If
    End Sub
#End Region

End Module
