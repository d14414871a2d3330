' Picks a form type from the first command-line argument, builds a LauncherApp around it, stores
' it in a shared field that GetHost exposes, sets its display options and runs it.
Imports MineLor.RegToy

Friend NotInheritable Class ScreenSaverLauncher

    Private Shared _host As LauncherApp

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing until Main assigns the host.
    ''' </summary>
    Public Shared Function GetHost() As LauncherApp
        Return _host
    End Function

    <STAThread()>
    Public Shared Sub Main(ByVal args() As String)

        Dim showTaskbar As Boolean
        Dim formType As System.Type = GetType(ScreenSaverForm2)
        showTaskbar = True
        If args.Length > 0 Then
            ' Case-insensitive, so "/P" also exits before any host is created.
            If String.Compare(args(0), "/p", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                Exit Sub
            Else
                ' Any other argument keeps ScreenSaverForm2 with a taskbar entry.
                If String.Compare(args(0), "/s", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    formType = GetType(ScreenSaverForm)
                    showTaskbar = False
                End If
            End If
        End If

        _host = New LauncherApp(args, formType, ApplicationName.RandomScreenSaver)

        _host.DisplayMode = DisplayMode.Maximized
        _host.ShowInTaskbar = showTaskbar
        ' The rotator opens the settings form when nothing is selected: that form then carries on.
        _host.ExitBehavior = YesNo.Yes
        _host.Run()

    End Sub

End Class
