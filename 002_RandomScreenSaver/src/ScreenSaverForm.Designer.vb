<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScreenSaverForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.randomProcess = New System.Diagnostics.Process()
        Me.SuspendLayout()
        '
        'randomProcess
        '
        Me.randomProcess.EnableRaisingEvents = True
        Me.randomProcess.StartInfo.Arguments = "/S"
        Me.randomProcess.StartInfo.Domain = ""
        Me.randomProcess.StartInfo.LoadUserProfile = False
        Me.randomProcess.StartInfo.Password = Nothing
        Me.randomProcess.StartInfo.StandardErrorEncoding = Nothing
        Me.randomProcess.StartInfo.StandardOutputEncoding = Nothing
        Me.randomProcess.StartInfo.UserName = ""
        Me.randomProcess.SynchronizingObject = Me
        '
        'ScreenSaverForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(290, 270)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Randomizer"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents randomProcess As System.Diagnostics.Process
End Class
