' Wraps one resource type inside a native module and lists the resources of that type through the
' Win32 resource functions. The constructor decides whether the type is an integer ID or a name
' and builds the string form that FindResource accepts. Resources enumerates once on first access
' and caches the array. EnumCallback fills a managed list that it reaches through a GCHandle.
Imports System.Runtime.InteropServices

'''<summary>モジュール内の特定の種類のリソースを列挙します.</summary>
Public NotInheritable Class NativeResourceType
    Private m_module As NativeResourceModule,
            m_Type As ResourceKind,
            m_typeString As String,
            m_isPredefined As Boolean,
            m_resources As NativeResource()

    Friend Sub New(ByVal hModule As NativeResourceModule, ByVal type As IntPtr)
        m_module = hModule
        ' Under the Win32 integer-resource convention, a type value whose bits above the low 16
        ' are zero is an ID, not a pointer to a string. The string form of an ID such as 6 is
        ' "#6", which FindResource treats as the same ID.
        m_isPredefined = type.ToInt64 >> 16 = 0
        If m_isPredefined Then
            m_Type = CType(type.ToInt32, ResourceKind)
            m_typeString = "#" & CStr(type.ToInt32)
        Else
            m_typeString = Marshal.PtrToStringAuto(type)
            ' A name such as "#3" is also parsed as ID 3 and marked numeric, while TypeString
            ' keeps "#3". If parsing fails, the type stays a name, and ResourcesType keeps its
            ' default value of 0.
            If m_typeString.Length >= 2 AndAlso m_typeString(0) = "#" Then
                Try
                    m_Type = CType(CInt(m_typeString.Substring(1)), ResourceKind)
                    m_isPredefined = True
                Catch
                End Try
            End If
        End If
    End Sub

#Region "Props"
    Public ReadOnly Property [Module] As NativeResourceModule
        Get
            Return m_module
        End Get
    End Property

    Public ReadOnly Property IsNumericId As Boolean
        Get
            Return m_isPredefined
        End Get
    End Property

    Public ReadOnly Property ResourcesType As ResourceKind
        Get
            Return m_Type
        End Get
    End Property

    Public ReadOnly Property TypeString As String
        Get
            Return m_typeString
        End Get
    End Property

    ''' <summary>
    ''' Enumeration runs only on the first read, and every later read returns the same cached array.
    ''' </summary>
    Public ReadOnly Property Resources As NativeResource()
        Get
            If m_resources Is Nothing Then
                m_resources = EnumResources()
            End If
            Return m_resources
        End Get
    End Property

#End Region

    Private Function EnumResources() As NativeResource()
        Dim handle As GCHandle
        Dim list = New List(Of NativeResource)
        ' EnumResourceNames hands this handle back to EnumCallback as lParam, which lets the
        ' callback reach the managed list. The enumeration is synchronous, so the list is complete
        ' when ToArray runs.
        handle = GCHandle.Alloc(list)
        If m_isPredefined Then
            NativeMethods.EnumResourceNames(m_module.Handle, CType(CInt(m_Type), IntPtr), AddressOf EnumCallback, handle)
        Else
            ' A named type is passed as an unmanaged Unicode copy of the string.
            NativeMethods.EnumResourceNames(m_module.Handle, Marshal.StringToHGlobalUni(m_typeString), AddressOf EnumCallback, handle)
        End If

        Return list.ToArray()
    End Function

    Private Function EnumCallback(ByVal hModule As IntPtr, ByVal lpType As IntPtr, ByVal lpName As IntPtr, ByVal lParam As GCHandle) As Boolean
        Dim list = DirectCast(lParam.Target, List(Of NativeResource))
        ' Returning True asks Windows to continue with the next name.
        list.Add(New NativeResource(Me, lpName))
        Return True
    End Function

    Public Function LockResourceData(ByVal pszName As String) As IntPtr
        ' Looks up the resource by name and by this type's string form, loads it, and returns the
        ' pointer that LockResource gives for its data.
        Dim hGlobal As IntPtr, hResInfo As IntPtr = NativeMethods.FindResource(m_module.Handle, pszName, m_typeString)
        hGlobal = NativeMethods.LoadResource(m_module.Handle, hResInfo)
        Return NativeMethods.LockResource(hGlobal)
    End Function

End Class
