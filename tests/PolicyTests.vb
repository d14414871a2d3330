Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports MineLor.RegToy

' Policy password and protected tools (AppRegistry, AppSettings, PolicyPasswordForm), as LauncherApp
' asks for it before a tool starts.
Public Class PolicyTests

    ''' <summary>
    ''' HKLM policy key. Its default (empty-named) value holds the password hash, and the per-tool
    ''' values sit beside it, as KeepPolicy records.
    ''' </summary>
    Private Const PolicyKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Policies\VELDEDEX\RegToy"

    ''' <summary>
    ''' Keeps the policy values the tests may write.
    ''' </summary>
    Private Shared Function KeepPolicy() As RegistryState
        ' Records the default value and both tool entries so that Dispose undoes whatever each
        ' test writes there.
        Dim state As New RegistryState
        state.KeepValue(PolicyKey, String.Empty)
        state.KeepValue(PolicyKey, "RandomScreenSaver")
        state.KeepValue(PolicyKey, "Options")
        Return state
    End Function

    <Fact>
    Public Sub ProtectedToolStartsOnlyAfterTheRightPassword()
        ' Disposing the returned state restores the policy values even when an assertion throws
        ' part way through.
        Using KeepPolicy()
            AppRegistry.SetPolicyPassword("abc")
            AppRegistry.SetAppProtected(ApplicationName.RandomScreenSaver, True)
            ' Sixteen bytes is the length of an MD5 digest, the hash the other test computes for
            ' the same password.
            Assert.Equal(16, AppRegistry.GetPolicyPasswordHash().Length)
            Assert.True(New AppSettings(ApplicationName.RandomScreenSaver).IsPolicyEnabled)

            Dim starts As Integer = 0
            ' Run is called twice on the same LauncherApp, and the Starting handler counts how
            ' often the tool really starts.
            Dim app As New LauncherApp({"/Startup"}, ApplicationName.RandomScreenSaver)
            AddHandler app.Starting, Sub(sender, e) starts += 1

            ' Wrong password: one typed entry and one message box captioned "Password", after
            ' which PolicyUser cancels the dialog, so starts must stay 0.
            Using user As New PolicyUser("wrong")
                app.Run()
                Assert.Equal(1, user.Typed)
                Assert.Equal({"Password"}, user.MessageCaptions.ToArray())
            End Using
            Assert.Equal(0, starts)

            ' Right password: no message box, and the tool starts exactly once.
            Using user As New PolicyUser("abc")
                app.Run()
                Assert.Equal(1, user.Typed)
                Assert.Empty(user.MessageCaptions)
            End Using
            Assert.Equal(1, starts)
        End Using
    End Sub

    <Fact>
    Public Sub PolicyNeedsABinaryPasswordAndAMarkedTool()
        Using KeepPolicy()
            Dim tool As New AppSettings(ApplicationName.RandomScreenSaver)
            ' With no password stored, enabling the tool's policy leaves it unprotected, and
            ' AskPolicyPassword returns True without ever showing the dialog, as Typed stays 0.
            AppRegistry.SetPolicyPassword(Nothing)
            tool.SetPolicyEnabled(True)
            Assert.False(AppRegistry.HasPolicyPassword())
            Assert.Null(AppRegistry.GetPolicyPasswordHash())
            Assert.False(tool.IsPolicyEnabled)
            Using user As New PolicyUser("abc")
                Assert.True(tool.AskPolicyPassword())
                Assert.Equal(0, user.Typed)
            End Using

            AppRegistry.SetPolicyPassword("abc")
            Using md5 As MD5 = MD5.Create()
                ' The stored hash is expected to be MD5 over the UTF-16 bytes of the password.
                Assert.Equal(md5.ComputeHash(Text.Encoding.Unicode.GetBytes("abc")), AppRegistry.GetPolicyPasswordHash())
            End Using
            ' OpenRaw reads the hive directly, so the kind check does not depend on AppRegistry.
            Assert.Equal(RegistryValueKind.Binary, TestRegistry.OpenRaw(PolicyKey, False).GetValueKind(String.Empty))
            tool.SetPolicyEnabled(False)
            Assert.False(AppRegistry.IsAppProtected(ApplicationName.RandomScreenSaver))
            Assert.False(tool.IsPolicyEnabled)

            ' Options always counts as protected.
            Dim options As New AppSettings(ApplicationName.Options)
            ' For Options the setter is expected to have no effect while a password exists.
            options.SetPolicyEnabled(False)
            Assert.True(options.IsPolicyEnabled)

            ' A password not stored as binary is no password.
            Registry.SetValue(PolicyKey, String.Empty, "abc")
            Assert.False(AppRegistry.HasPolicyPassword())
            Assert.Null(AppRegistry.GetPolicyPasswordHash())
            ' Even Options is not protected once the password is no longer binary.
            Assert.False(options.IsPolicyEnabled)

            AppRegistry.SetPolicyPassword("abc")
            ' An empty password is expected to remove the stored one, as Nothing did earlier.
            AppRegistry.SetPolicyPassword(String.Empty)
            Assert.False(AppRegistry.HasPolicyPassword())
        End Using
    End Sub

    ''' <summary>
    ''' Plays the user at the policy dialog from a timer: types the password into the PolicyPasswordForm
    ''' and presses OK; a message box (a wrong password) is closed and the dialog then cancelled.
    ''' After 10 s every open form is closed, so a test never hangs.
    ''' </summary>
    Private NotInheritable Class PolicyUser
        Implements IDisposable

        Private ReadOnly _password As String
        ''' <summary>
        ''' A Windows Forms timer ticks on the UI thread whose message loop is running, here the
        ''' modal dialog's, so Act can touch the forms directly.
        ''' </summary>
        Private ReadOnly _timer As New Timer With {.Interval = 100}
        ''' <summary>
        ''' Start of the 10 second limit after which Act closes every form.
        ''' </summary>
        Private ReadOnly _started As DateTime = DateTime.Now
        ''' <summary>
        ''' Ensures Cancel is pressed only once, even if the dialog is still open on later ticks.
        ''' </summary>
        Private _cancelled As Boolean
        ''' <summary>
        ''' Number of passwords typed; tests read it to see whether the dialog was shown at all.
        ''' </summary>
        Public Typed As Integer
        Public ReadOnly MessageCaptions As New List(Of String)

        Public Sub New(ByVal password As String)
            _password = password
            AddHandler _timer.Tick, AddressOf Act
            _timer.Start()
        End Sub

        Private Sub Act(ByVal sender As Object, ByVal e As EventArgs)
            ' A snapshot array, because closing forms changes Application.OpenForms while it is
            ' enumerated.
            Dim forms As Form() = Application.OpenForms.Cast(Of Form)().ToArray()
            If (DateTime.Now - _started).TotalSeconds > 10 Then
                For Each f As Form In forms
                    f.Close()
                Next
                Return
            End If

            ' The message box is found by its type name rather than by its type.
            Dim message As Form = forms.FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
            Dim dialog As PolicyPasswordForm = forms.OfType(Of PolicyPasswordForm)().FirstOrDefault()
            ' A message box is handled before the dialog: its caption is recorded and it is closed
            ' first.
            If message IsNot Nothing Then
                MessageCaptions.Add(message.Text)
                message.Close()
            ElseIf dialog IsNot Nothing Then
                Dim buttons As Button() = dialog.Controls.OfType(Of Button)().ToArray()
                ' First visit: fill the only text box and press OK. On a later visit, a recorded
                ' message means the password was refused, so Cancel is pressed.
                If Typed = 0 Then
                    dialog.Controls.OfType(Of TextBox)().Single().Text = _password
                    Typed += 1
                    Dim ok As Button = buttons.Single(Function(b) b.Text = "OK")
                    ' BeginInvoke posts the click so that it runs after this tick has returned
                    ' rather than inside it.
                    dialog.BeginInvoke(New Action(AddressOf ok.PerformClick))
                ElseIf MessageCaptions.Count > 0 AndAlso Not _cancelled Then
                    _cancelled = True
                    Dim cancel As Button = buttons.Single(Function(b) b.Text = "Cancel")
                    dialog.BeginInvoke(New Action(AddressOf cancel.PerformClick))
                End If
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Stops the timer, so no tick acts on forms after the Using block ends.
            _timer.Dispose()
        End Sub
    End Class

End Class
