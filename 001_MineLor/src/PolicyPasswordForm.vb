Imports System.Security.Cryptography

''' <summary>
''' Asks for the policy password before a program under policy starts. The dialog closes with OK
''' only when the MD5 hash of the typed password (UTF-16, as AppRegistry.SetPolicyPassword stores
''' it) equals the stored hash; a wrong password leaves the dialog open, and Cancel or closing the
''' window gives Cancel.
''' </summary>
Public NotInheritable Class PolicyPasswordForm
    Inherits Form

    Private ReadOnly _hash As Byte()
    Private ReadOnly _prompt As Label
    Private ReadOnly _password As TextBox
    Private ReadOnly _ok As Button
    Private ReadOnly _cancel As Button

    ''' <param name="hash">The stored password hash; with Nothing no password is accepted.</param>
    Public Sub New(ByVal hash As Byte())
        _hash = hash

        _prompt = New Label
        _prompt.AutoSize = True
        _prompt.Location = New Point(12, 12)
        _prompt.Text = "Enter the policy password:"

        _password = New TextBox
        _password.Location = New Point(12, 36)
        _password.Size = New Size(296, 20)
        _password.UseSystemPasswordChar = True

        _ok = New Button
        _ok.Location = New Point(152, 68)
        _ok.Size = New Size(75, 24)
        _ok.Text = "OK"
        AddHandler _ok.Click, AddressOf Ok_Click

        _cancel = New Button
        _cancel.Location = New Point(233, 68)
        _cancel.Size = New Size(75, 24)
        _cancel.Text = "Cancel"
        _cancel.DialogResult = DialogResult.Cancel

        Me.Text = "Password"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(320, 104)
        Me.AcceptButton = _ok
        Me.CancelButton = _cancel
        Me.Controls.AddRange(New Control() {_prompt, _password, _ok, _cancel})
    End Sub

    Private Sub Ok_Click(ByVal sender As Object, ByVal e As EventArgs)
        If IsPasswordCorrect(_password.Text) Then
            Me.DialogResult = DialogResult.OK
        Else
            MessageBox.Show(Me, "The password is wrong.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            _password.SelectAll()
            _password.Focus()
        End If
    End Sub

    Private Function IsPasswordCorrect(ByVal password As String) As Boolean
        If _hash Is Nothing OrElse String.IsNullOrEmpty(password) Then Return False
        Dim typed As Byte()
        Using hasher As MD5 = MD5.Create()
            typed = hasher.ComputeHash(System.Text.Encoding.Unicode.GetBytes(password))
        End Using
        Return typed.SequenceEqual(_hash)
    End Function
End Class
