Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' Shared helpers for forms, list views, tree views, strings and the process token.
''' </summary>
<HideModuleName()> _
Public Module UtilityHelper

    ''' <summary>
    ''' Creates an instance of type through its public parameterless constructor.
    ''' </summary>
    Public Function CreateInstance(Of T)(ByVal type As Type) As T
        Return CType(Activator.CreateInstance(type), T)
    End Function

    ''' <summary>
    ''' The message for code in the current language (AppEnvironment.CommonMessage).
    ''' </summary>
    Public Function GetResourceString(ByVal code As ErrorCode) As String
        Return AppEnvironment.CommonMessage(CInt(code))
    End Function

    ''' <summary>
    ''' Appends the time, the program and the exception with its stack trace to
    ''' "&lt;executable name&gt;.log" in AppRegistry.LocalDataPath. A log that cannot be written is
    ''' reported to the trace listeners instead, so logging never throws.
    ''' </summary>
    Public Sub LogException(ByVal ex As Exception)
        Dim logFile As String = Path.Combine(AppRegistry.LocalDataPath, Path.GetFileNameWithoutExtension(AppEnvironment.ExecutablePath) & ".log")
        Dim entry As String = String.Concat(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), " ", AppEnvironment.ExecutablePath, AppEnvironment.NewLine, ex.ToString(), AppEnvironment.NewLine, AppEnvironment.NewLine)
        Try
            Directory.CreateDirectory(AppRegistry.LocalDataPath)
            File.AppendAllText(logFile, entry)
        Catch logError As Exception When TypeOf logError Is IOException OrElse TypeOf logError Is UnauthorizedAccessException
            Trace.WriteLine(entry)
        End Try
    End Sub

    ''' <summary>
    ''' Every node of the tree, each parent before its children, in display order.
    ''' </summary>
    Public Function GetAllNodes(ByVal tree As TreeView) As TreeNode()
        Dim result As New List(Of TreeNode)
        AddNodes(tree.Nodes, result)
        Return result.ToArray()
    End Function

    Private Sub AddNodes(ByVal nodes As TreeNodeCollection, ByVal result As List(Of TreeNode))
        For Each node As TreeNode In nodes
            result.Add(node)
            AddNodes(node.Nodes, result)
        Next
    End Sub

    ''' <summary>
    ''' Splits at every occurrence of separator; empty parts are kept.
    ''' </summary>
    Public Function SplitByString(ByVal text As String, ByVal separator As String) As String()
        Return text.Split(New String() {separator}, StringSplitOptions.None)
    End Function

    ''' <summary>
    ''' Splits at every occurrence of separator; empty parts are kept.
    ''' </summary>
    Public Function SplitByChar(ByVal text As String, ByVal separator As Char) As String()
        Return text.Split(separator)
    End Function

    ''' <summary>
    ''' Splits text into its lines at CR LF, CR or LF; empty lines are kept.
    ''' </summary>
    Public Function SplitLines(ByVal text As String) As String()
        Return text.Split(New String() {ControlChars.CrLf, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.None)
    End Function

    ''' <summary>
    ''' Moves item within its list view to index. A negative index, or one past the last item,
    ''' moves it to the end.
    ''' </summary>
    Public Sub MoveItemTo(ByVal item As ListViewItem, ByVal index As Integer)
        Dim items As ListView.ListViewItemCollection = item.ListView.Items
        items.Remove(item)
        If index < 0 OrElse index >= items.Count Then
            items.Add(item)
        Else
            items.Insert(index, item)
        End If
    End Sub

    ''' <summary>
    ''' Moves item so that it stands just before or just after destination in the same list view.
    ''' </summary>
    Public Sub MoveItemRelative(ByVal item As ListViewItem, ByVal destination As ListViewItem, ByVal position As DropPosition)
        If item Is destination Then Return
        Dim items As ListView.ListViewItemCollection = item.ListView.Items
        items.Remove(item)
        If position = DropPosition.After Then
            items.Insert(destination.Index + 1, item)
        Else
            items.Insert(destination.Index, item)
        End If
    End Sub

    ''' <summary>
    ''' The Text of every item, in list order.
    ''' </summary>
    Public Function GetItemTexts(ByVal list As ListView) As String()
        Dim result As String() = New String(list.Items.Count - 1) {}
        For i As Integer = 0 To result.Length - 1
            result(i) = list.Items(i).Text
        Next
        Return result
    End Function

    Public Function MaxFloat(ByVal values As Single()) As Single
        Return values.Max()
    End Function

    ''' <summary>
    ''' The index of the count-th occurrence of c (count 1 is the first), or -1 when text holds
    ''' fewer. For "\REGISTRY\MACHINE\SOFTWARE" and count 3 this is 17.
    ''' </summary>
    Public Function IndexOfNthChar(ByVal text As String, ByVal c As Char, ByVal count As Integer) As Integer
        Dim index As Integer = -1
        For i As Integer = 1 To count
            index = text.IndexOf(c, index + 1)
            If index < 0 Then Return -1
        Next
        Return index
    End Function

    ''' <summary>
    ''' Enables privilegeName (for example "SeShutdownPrivilege") in the token of this process.
    ''' Throws Win32Exception when the token cannot be opened or adjusted, or when the account does
    ''' not hold the privilege.
    ''' </summary>
    Public Sub EnablePrivilege(ByVal privilegeName As String)
        Dim state As New TokenPrivileges
        state.PrivilegeCount = 1
        state.Attributes = SE_PRIVILEGE_ENABLED
        If Not LookupPrivilegeValue(Nothing, privilegeName, state.Luid) Then Throw New Win32Exception()

        Dim token As SafeAccessTokenHandle = Nothing
        Using current As Process = Process.GetCurrentProcess()
            If Not OpenProcessToken(current.Handle, TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY, token) Then Throw New Win32Exception()
        End Using
        Using token
            ' AdjustTokenPrivileges succeeds even when the privilege was not assigned; the last
            ' error then says ERROR_NOT_ALL_ASSIGNED.
            Dim adjusted As Boolean = AdjustTokenPrivileges(token, False, state, Marshal.SizeOf(state), IntPtr.Zero, IntPtr.Zero)
            Dim lastError As Integer = Marshal.GetLastWin32Error()
            If Not adjusted OrElse lastError = ERROR_NOT_ALL_ASSIGNED Then Throw New Win32Exception(lastError)
        End Using
    End Sub

#Region " advapi32 "

    Private Const TOKEN_QUERY As Integer = &H8
    Private Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20
    Private Const SE_PRIVILEGE_ENABLED As Integer = &H2
    Private Const ERROR_NOT_ALL_ASSIGNED As Integer = 1300

    ''' <summary>
    ''' LUID: a 32-bit low part and a 32-bit high part.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure Luid
        Public LowPart As Integer
        Public HighPart As Integer
    End Structure

    ''' <summary>
    ''' TOKEN_PRIVILEGES holding one LUID_AND_ATTRIBUTES.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure TokenPrivileges
        Public PrivilegeCount As Integer
        Public Luid As Luid
        Public Attributes As Integer
    End Structure

    <DllImport("advapi32.dll", SetLastError:=True)>
    Private Function OpenProcessToken(ByVal processHandle As IntPtr, ByVal desiredAccess As Integer, ByRef tokenHandle As SafeAccessTokenHandle) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    <DllImport("advapi32.dll", EntryPoint:="LookupPrivilegeValueW", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Function LookupPrivilegeValue(ByVal systemName As String, ByVal name As String, ByRef luid As Luid) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    <DllImport("advapi32.dll", SetLastError:=True)>
    Private Function AdjustTokenPrivileges(ByVal tokenHandle As SafeAccessTokenHandle, <MarshalAs(UnmanagedType.Bool)> ByVal disableAllPrivileges As Boolean, ByRef newState As TokenPrivileges, ByVal bufferLength As Integer, ByVal previousState As IntPtr, ByVal returnLength As IntPtr) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

#End Region

End Module
