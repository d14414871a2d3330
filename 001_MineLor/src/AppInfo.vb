''' <summary>
''' Cung cấp các giá trị hằng của ứng dụng. Lớp tĩnh.
''' </summary>
Public NotInheritable Class AppInfo
    ''' <summary>
    ''' Only shared members are exposed. The data folders are resolved once, when the class is first
    ''' used. The registry paths spell out the short name literally, so changing ShortName does not
    ''' move them.
    ''' </summary>
    Private Sub New()
        'Vô hiệu cứng, không thể khởi tạo.
    End Sub

    ''' <summary>
    ''' Nhãn cơ sở.
    ''' </summary>
    Public Const ShortName As String = "TX"
    ''' <summary>
    ''' Tên đầy đủ.
    ''' </summary>
    Public Const FullName As String = "Truc Xanh"
    ''' <summary>
    ''' Thư mục dữ liệu của người dùng hiện hành.
    ''' </summary>
    Public Shared ReadOnly UserDataFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ShortName)
    ''' <summary>
    ''' Thư mục dữ liệu dùng chung.
    ''' </summary>
    Public Shared ReadOnly CommonDataFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ShortName)
    ''' <summary>
    ''' Khóa lưu trữ, được đặt tại sổ đăng kí của người dùng.
    ''' </summary>
    Public Const UserRegistryPath As String = "HKEY_CURRENT_USER\Software\TX"
    ''' <summary>
    ''' Khóa lưu trữ, được đặt tại sổ đăng kí của hệ thống.
    ''' </summary>
    Public Const MachineRegistryPath As String = "HKEY_LOCAL_MACHINE\Software\TX"
    ''' <summary>
    ''' Địa chỉ thư liên hệ.
    ''' </summary>
    Public Const SupportEmail As String = "lienhe@trucxanh.example"
    ''' <summary>
    ''' Trang chủ.
    ''' </summary>
    Public Const WebsiteUrl As String = "http://trucxanh.example/"
End Class
