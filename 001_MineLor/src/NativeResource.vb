Imports System.Runtime.InteropServices

''' <summary>One resource of a NativeResourceType, named by a numeric id or by a string.</summary>
Public NotInheritable Class NativeResource
    Private ReadOnly m_type As NativeResourceType
    Private ReadOnly m_name As String

    Friend Sub New(ByVal type As NativeResourceType, ByVal name As IntPtr)
        m_type = type
        ' As with resource types, a name with zero high bits is an integer id, kept in the "#nnn"
        ' form FindResource takes. A string name is copied now: the pointer is valid only during
        ' the enumeration.
        If name.ToInt64() >> 16 = 0 Then
            m_name = "#" & CStr(name.ToInt64())
        Else
            m_name = Marshal.PtrToStringUni(name)
        End If
    End Sub

    Public ReadOnly Property ResourceType As NativeResourceType
        Get
            Return m_type
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_name
        End Get
    End Property

End Class
