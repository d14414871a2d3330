' Runs the user's selected screen savers one after another inside a black full-screen form,
' switching every few minutes. On load it reads the selected saver paths, the pending rotation
' list, the interval and the random flag from the user registry key, then starts the first saver
' and the timer. Each timer tick stops the running saver, draws the next path from drawList and
' starts it in a new process. When a saver exits on its own, the remaining rotation is written
' back to the registry and the form closes, so the next run continues where this one stopped.
Option Strict On
Option Explicit On
Option Infer On

Friend Partial Class ScreenSaverForm
    Private screenSavers As String() = New String() {}
    Private drawList As New List(Of String)
    Private IsRandom As Boolean
    Private Interval As Integer
    Private Const OneSecond As Integer = 1000
    ''' <summary>
    ''' With the form as SynchronizingObject, Elapsed is raised on the form's thread, so
    ''' DrawScreenSavers can touch the form and the process safely ordered with other events.
    ''' </summary>
    Private WithEvents MainTimer As New System.Timers.Timer With {.SynchronizingObject = Me}
    Private _lockChangeScreen As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        If Not Me.GetScreenSaversList Then
            Me.Close()
            Return
        End If

        Size = Screen.PrimaryScreen.Bounds.Size
        BackColor = Color.Black
        Location = New Point(0, 0)

        ' Setting TopMost and clearing it after Show brings the form to the front once without
        ' keeping it above the saver it starts.
        TopMost = True
        Me.Show()
        TopMost = False


        Me.DrawScreenSavers()
        ' Interval is in minutes: for example 5 gives 5 * 60 * 1000 = 300000 ms.
        MainTimer.Interval = Me.Interval * 60 * OneSecond
        MainTimer.Start()
        MyBase.OnLoad(e)
    End Sub

    Private Function GetScreenSaversList() As Boolean
        Dim SettingKey As Microsoft.Win32.RegistryKey = ScreenSaverLauncher.GetHost().Settings.GetUserRegistryKey

        ' Only a multi-string value is read, and paths whose file no longer exists are dropped.
        If RegistryHelper2.HasValueOfKind(SettingKey, RandomScreenSaver.Setting.SelectedScreenSavers.ToString, Microsoft.Win32.RegistryValueKind.MultiString) Then
            Dim tempList As New List(Of String)
            For Each value As String In CType(SettingKey.GetValue(RandomScreenSaver.Setting.SelectedScreenSavers.ToString), String())
                If IO.File.Exists(value) Then
                    tempList.Add(value)
                End If
            Next
            Me.screenSavers = tempList.ToArray
        End If

        ' With nothing to show, the settings form is opened and False makes OnLoad close this
        ' form.
        If Me.screenSavers.Length = 0 Then
            MessageBox.Show("Please select some ScreenSavers to circle", "RegToy - Random ScreenSaver", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Dim settingsForm As New ScreenSaverForm2
            settingsForm.Show()
            Return False
        Else
            ' Only saved entries that ContainsIgnoreCase finds in screenSavers are kept, so a
            ' deselected saver is not resumed.
            If RegistryHelper2.HasValueOfKind(SettingKey, RandomScreenSaver.Setting.NextScreenSavers.ToString, Microsoft.Win32.RegistryValueKind.MultiString) Then
                For Each value As String In CType(SettingKey.GetValue(RandomScreenSaver.Setting.NextScreenSavers.ToString), String())
                    If StringListUtils.ContainsIgnoreCase(screenSavers, value) Then
                        drawList.Add(value)
                    End If
                Next
            End If

            ' Defaults to 1 and is clamped so the timer never gets a zero or negative interval.
            Interval = RegistryHelper2.GetValue(Of Integer)(SettingKey, RandomScreenSaver.Setting.Interval.ToString, 1)
            If Interval < 1 Then Interval = 1

            Me.IsRandom = RegistryHelper2.GetValue(Of Boolean)(SettingKey, RandomScreenSaver.Setting.Random.ToString, False)
            SettingKey = Nothing
            Return True
        End If
    End Function

    Private Sub randomProcess_Exited(sender As Object, e As EventArgs) Handles randomProcess.Exited
        ' Set while switching, so killing the old saver does not save and close. The killed saver's
        ' event can also arrive after the next one has started: only a saver that has exited counts.
        If _lockChangeScreen OrElse Not Me.randomProcess.HasExited Then Return
        Try
            ' Any failure while saving is swallowed; the form closes either way.
            ScreenSaverLauncher.GetHost().Settings.GetUserRegistryKey.SetValue(RandomScreenSaver.Setting.NextScreenSavers.ToString, Me.drawList.ToArray)
        Catch
        Finally
            Me.Close()
        End Try
    End Sub
    Private Sub MainTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles MainTimer.Elapsed
        Me.DrawScreenSavers()
    End Sub

    Private Sub DrawScreenSavers()
        _lockChangeScreen = True

        CheckProcessStatus()
        ' Refilling only when empty means each saver is drawn once per cycle: with three savers,
        ' the fourth draw starts a fresh copy of the list.
        If drawList.Count = 0 Then
            Me.drawList.AddRange(Me.screenSavers)
        End If

        ' Random.Next(count) yields 0 to count - 1; without randomness the first entry is taken,
        ' giving the stored order.
        Dim pos As Integer = If(Me.IsRandom, New Random().Next(Me.drawList.Count), 0)
        Dim file As String = drawList(pos)
        Me.drawList.RemoveAt(pos)
        Me.randomProcess.StartInfo.FileName = file
        ' A new process object for each saver: the stopped one's exit, which can still be on its way,
        ' then never stands for the new one's.
        Me.randomProcess = New Process With {.StartInfo = Me.randomProcess.StartInfo, .EnableRaisingEvents = True, .SynchronizingObject = Me}
        Me.randomProcess.Start()
        _lockChangeScreen = False

    End Sub
    ''' <summary>
    ''' Escalates step by step: Esc key, one second's wait, CloseMainWindow, another second, then
    ''' Kill with an unbounded wait; errors are shown in a message box.
    ''' </summary>
    Private Sub CheckProcessStatus()
        Try
            Dim IsRunning As Boolean = Me.IsProcessRunning
            If IsRunning Then
                SendKeys.SendWait("{ESC}")
                Me.randomProcess.WaitForExit(OneSecond)
                IsRunning = Me.IsProcessRunning
                If IsRunning Then
                    Me.randomProcess.CloseMainWindow()
                    Me.randomProcess.WaitForExit(OneSecond)
                    IsRunning = Me.IsProcessRunning
                    If IsRunning Then
                        Me.randomProcess.Kill()
                        Me.randomProcess.WaitForExit()
                    End If

                End If
            End If


        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' True only when a process exists and has not exited; an exception leaves the default False.
    ''' </summary>
    Private Function IsProcessRunning() As Boolean
        Try
            Return Not (Me.randomProcess Is Nothing OrElse Me.randomProcess.HasExited)
        Catch ex As InvalidOperationException
        Catch ex As Exception
        End Try
    End Function
End Class
