Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports RandomScreenSaver

' The program (002) as it starts: ScreenSaverLauncher.Main with its switches, the rotator screen
' and its queue, with the tool's settings under its own registry key.
Public Class ProgramTests

    <Fact>
    Public Sub PreviewSwitchExitsAtOnceWithoutTouchingTheRegistry()
        Using home As New TempFolder
            Dim start As New ProcessStartInfo("mono", """" & ProgramRun.ExePath & """ /P") With {.UseShellExecute = False}
            start.EnvironmentVariables("HOME") = home.Path
            Using p As Process = Process.Start(start)
                Assert.True(p.WaitForExit(20000))
                Assert.Equal(0, p.ExitCode)
            End Using
            Assert.False(Directory.Exists(Path.Combine(home.Path, ".mono", "registry")))
        End Using
    End Sub

    <Fact>
    Public Sub RotatorRunsTheSelectionInOrderAndSavesTheRestWhenTheSaverEnds()
        Using tool As New ToolState, savers As New SaverFolder
            Dim a As String = savers.Add("a"), b As String = savers.Add("b")
            tool.Key.SetValue("SelectedScreenSavers", {a, Path.Combine(savers.Path, "gone.scr"), b}, RegistryValueKind.MultiString)
            tool.Key.SetValue("Interval", "0")
            Using run As New ProgramRun("/S")
                Assert.True(savers.WaitForStarts(1))
                Dim form As Form = run.MainForm
                Assert.Equal("ScreenSaverForm", form.GetType().Name)
                Assert.False(form.ShowInTaskbar)
                Assert.Equal(Screen.PrimaryScreen.Bounds.Size, form.Size)
                ' An Interval below 1 counts as one minute.
                Assert.Equal(60000.0, CType(ProgramRun.Field(form, "_MainTimer"), Timers.Timer).Interval)

                ' Each interval stops the running saver and starts the next; a new cycle follows the last.
                run.NextSaver()
                Assert.True(savers.WaitForStarts(2))
                run.NextSaver()
                Assert.True(savers.WaitForStarts(3))
                Assert.Equal({"a.scr /S", "b.scr /S", "a.scr /S"}, savers.Starts)

                run.EndSaver()
                Assert.True(run.Ended())
            End Using
            Assert.Equal({b}, CType(tool.Key.GetValue("NextScreenSavers"), String()))
        End Using
    End Sub

    <Fact>
    Public Sub RotatorResumesTheSavedQueueKeepingOnlySelectedEntries()
        Using tool As New ToolState, savers As New SaverFolder
            Dim a As String = savers.Add("a"), b As String = savers.Add("b"), c As String = savers.Add("c")
            tool.Key.SetValue("SelectedScreenSavers", {a, b}, RegistryValueKind.MultiString)
            tool.Key.SetValue("NextScreenSavers", {c, b}, RegistryValueKind.MultiString)
            Using run As New ProgramRun("/s")
                Assert.True(savers.WaitForStarts(1))
                Assert.Equal({"b.scr /S"}, savers.Starts)
                run.EndSaver()
                Assert.True(run.Ended())
            End Using
            Assert.Empty(CType(tool.Key.GetValue("NextScreenSavers"), String()))
        End Using
    End Sub

    <Fact>
    Public Sub RandomRotationRunsEachSaverOncePerCycle()
        Using tool As New ToolState, savers As New SaverFolder
            tool.Key.SetValue("SelectedScreenSavers", {savers.Add("a"), savers.Add("b"), savers.Add("c")}, RegistryValueKind.MultiString)
            tool.Key.SetValue("Random", "True")
            Using run As New ProgramRun("/s")
                Assert.True(savers.WaitForStarts(1))
                run.NextSaver()
                run.NextSaver()
                Assert.True(savers.WaitForStarts(3))
                Assert.Equal({"a.scr /S", "b.scr /S", "c.scr /S"}, savers.Starts.OrderBy(Function(s) s).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RotatorWithNothingToRunTellsTheUserAndOpensTheSettings()
        Using tool As New ToolState, savers As New SaverFolder
            tool.Key.SetValue("SelectedScreenSavers", {Path.Combine(savers.Path, "gone.scr")}, RegistryValueKind.MultiString)
            Using run As New ProgramRun("/s")
                Dim message As Form = run.WaitForForm(Function(f) f.GetType().Name = "MessageBoxForm")
                Assert.Equal("RegToy - Random ScreenSaver", message.Text)
                message.Invoke(New Action(AddressOf message.Close))

                Assert.True(ProgramRun.WaitUntil(Function() run.MainForm IsNot Nothing AndAlso run.MainForm.GetType().Name = "ScreenSaverForm2" AndAlso run.MainForm.InvokeRequired))
                Dim settings As Form = run.MainForm
                Assert.Equal("RegToy - Random ScreenSaver", settings.Text)
                Assert.Equal(0, savers.Starts.Length)
                settings.Invoke(New Action(AddressOf settings.Close))
                Assert.True(run.Ended())
            End Using
        End Using
    End Sub

End Class

''' <summary>
''' Runs ScreenSaverLauncher.Main on its own UI thread, as the program starts, and plays the parts
''' of the rotator's timer and of the user. Dispose closes what is still open and kills the saver.
''' </summary>
Friend NotInheritable Class ProgramRun
    Implements IDisposable

    Public Shared ReadOnly ExePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RandomScreenSaver.exe")
    Private ReadOnly _thread As Thread

    Public Sub New(ByVal ParamArray args As String())
        _thread = New Thread(Sub() ScreenSaverLauncher.Main(args)) With {.IsBackground = True}
        _thread.SetApartmentState(ApartmentState.STA)
        _thread.Start()
    End Sub

    Public Shared Function WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 15) As Boolean
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            If DateTime.Now > limit Then Return False
            Thread.Sleep(50)
        Loop
        Return True
    End Function

    Public Shared Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    ''' <summary>The main form of the running host, or Nothing before it has one.</summary>
    Public ReadOnly Property MainForm As Form
        Get
            Dim host As LauncherApp = ScreenSaverLauncher.GetHost()
            If host Is Nothing OrElse host.GetAppContext Is Nothing Then Return Nothing
            Return host.GetMainForm
        End Get
    End Property

    Public Function WaitForForm(ByVal match As Func(Of Form, Boolean)) As Form
        Dim found As Form = Nothing
        Assert.True(WaitUntil(Function()
                                  ' A form takes calls from the test once its window belongs to the UI thread.
                                  found = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) match(f) AndAlso f.InvokeRequired)
                                  Return found IsNot Nothing
                              End Function))
        Return found
    End Function

    ''' <summary>What the rotator's timer does when an interval ends, on the form's thread.</summary>
    Public Sub NextSaver()
        Dim form As Form = MainForm
        form.Invoke(New Action(Sub() form.GetType().GetMethod("DrawScreenSavers", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, Nothing)))
    End Sub

    ''' <summary>The running saver ends by itself (the user moved the mouse).</summary>
    Public Sub EndSaver()
        Dim saver As Process = CType(Field(MainForm, "_randomProcess"), Process)
        Process.GetProcessById(saver.Id).Kill()
    End Sub

    Public Function Ended() As Boolean
        Return _thread.Join(15000)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _thread.IsAlive Then Return
        Dim form As Form = MainForm
        If form IsNot Nothing AndAlso form.GetType().Name = "ScreenSaverForm" Then
            Dim saver As Process = CType(Field(form, "_randomProcess"), Process)
            ' The saver's end then closes the rotator, as the user's input would.
            Try
                If Not saver.HasExited Then saver.Kill()
            Catch ex As InvalidOperationException
            End Try
        End If
        WaitUntil(Function() Not _thread.IsAlive, 3)
        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            Try
                open.Invoke(New Action(AddressOf open.Close))
            Catch ex As Exception
            End Try
        Next
        _thread.Join(15000)
    End Sub
End Class

''' <summary>
''' Screen savers for a run: executable shell scripts that log their name and arguments (and their
''' process id), then sleep. Dispose kills the savers still running and deletes the files.
''' </summary>
Friend NotInheritable Class SaverFolder
    Implements IDisposable

    Private ReadOnly _folder As New TempFolder
    Private ReadOnly _log As String
    Private ReadOnly _pids As String
    Private ReadOnly _placed As New List(Of String)

    Public Sub New()
        _log = System.IO.Path.Combine(_folder.Path, "log")
        _pids = System.IO.Path.Combine(_folder.Path, "pids")
    End Sub

    Public ReadOnly Property Path As String
        Get
            Return _folder.Path
        End Get
    End Property

    ''' <summary>A saver in this folder, or in <paramref name="folder"/> (deleted on Dispose).</summary>
    Public Function Add(ByVal name As String, Optional ByVal folder As String = Nothing) As String
        Dim file As String = System.IO.Path.Combine(If(folder, _folder.Path), name & ".scr")
        If folder IsNot Nothing Then _placed.Add(file)
        IO.File.WriteAllText(file, "#!/bin/sh" & vbLf & "echo ""$(basename ""$0"") $*"" >> """ & _log & """" & vbLf &
                             "echo $$ >> """ & _pids & """" & vbLf & "exec sleep 600" & vbLf)
        Process.Start("chmod", "+x """ & file & """").WaitForExit()
        Return file
    End Function

    Public Function Starts() As String()
        If Not IO.File.Exists(_log) Then Return New String() {}
        Return IO.File.ReadAllLines(_log)
    End Function

    Public Function WaitForStarts(ByVal count As Integer) As Boolean
        Return ProgramRun.WaitUntil(Function() Starts().Length >= count)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If IO.File.Exists(_pids) Then
            For Each line As String In IO.File.ReadAllLines(_pids)
                Try
                    Process.GetProcessById(CInt(line)).Kill()
                Catch ex As ArgumentException
                Catch ex As InvalidOperationException
                End Try
            Next
        End If
        For Each file As String In _placed
            IO.File.Delete(file)
        Next
        _folder.Dispose()
    End Sub
End Class

''' <summary>
''' The tool's own registry key (the one the rotator reads and the settings screen writes), emptied
''' for a test and put back afterwards, with the screen saver the desktop uses.
''' </summary>
Friend NotInheritable Class ToolState
    Implements IDisposable

    Public Const KeyPath As String = "HKEY_CURRENT_USER\Software\VELDEDEX\RegToy\RandomScreenSaver"
    Public Const DesktopPath As String = "HKEY_CURRENT_USER\Control Panel\Desktop"
    Private ReadOnly _state As New RegistryState
    Public ReadOnly Key As RegistryKey

    Public Sub New()
        For Each name As String In {"ScreenSavers", "SelectedScreenSavers", "NextScreenSavers", "Interval", "Random"}
            _state.KeepValue(KeyPath, name)
        Next
        _state.KeepValue(DesktopPath, "SCRNSAVE.EXE")
        Key = Registry.CurrentUser.CreateSubKey("Software\VELDEDEX\RegToy\RandomScreenSaver")
        For Each name As String In Key.GetValueNames()
            Key.DeleteValue(name)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _state.Dispose()
    End Sub
End Class

''' <summary>
''' A fresh temporary folder, deleted on Dispose.
''' </summary>
Friend NotInheritable Class TempFolder
    Implements IDisposable

    Public ReadOnly Path As String = TestFolder.Create()

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Path, True)
    End Sub
End Class
