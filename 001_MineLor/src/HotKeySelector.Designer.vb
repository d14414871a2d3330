<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HotKeySelector
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.CBCtrl = New ComponentFactory.Krypton.Toolkit.KryptonCheckBox
        Me.CBAlt = New ComponentFactory.Krypton.Toolkit.KryptonCheckBox
        Me.CBShift = New ComponentFactory.Krypton.Toolkit.KryptonCheckBox
        Me.CBWin = New ComponentFactory.Krypton.Toolkit.KryptonCheckBox
        Me.TB = New HotKeyTextBox
        Me.SuspendLayout()
        '
        'CBCtrl
        '
        Me.CBCtrl.Location = New System.Drawing.Point(44, 0)
        Me.CBCtrl.Margin = New System.Windows.Forms.Padding(0)
        Me.CBCtrl.Name = "CBCtrl"
        Me.CBCtrl.Size = New System.Drawing.Size(43, 20)
        Me.CBCtrl.TabIndex = 0
        Me.CBCtrl.Text = "Ctrl"
        Me.CBCtrl.Values.ExtraText = ""
        Me.CBCtrl.Values.Image = Nothing
        Me.CBCtrl.Values.Text = "Ctrl"
        '
        'CBAlt
        '
        Me.CBAlt.Location = New System.Drawing.Point(0, 0)
        Me.CBAlt.Margin = New System.Windows.Forms.Padding(0)
        Me.CBAlt.Name = "CBAlt"
        Me.CBAlt.Size = New System.Drawing.Size(39, 20)
        Me.CBAlt.TabIndex = 1
        Me.CBAlt.Text = "Alt"
        Me.CBAlt.Values.ExtraText = ""
        Me.CBAlt.Values.Image = Nothing
        Me.CBAlt.Values.Text = "Alt"
        '
        'CBShift
        '
        Me.CBShift.Location = New System.Drawing.Point(91, 0)
        Me.CBShift.Margin = New System.Windows.Forms.Padding(0)
        Me.CBShift.Name = "CBShift"
        Me.CBShift.Size = New System.Drawing.Size(48, 20)
        Me.CBShift.TabIndex = 2
        Me.CBShift.Text = "Shift"
        Me.CBShift.Values.ExtraText = ""
        Me.CBShift.Values.Image = Nothing
        Me.CBShift.Values.Text = "Shift"
        '
        'CBWin
        '
        Me.CBWin.Location = New System.Drawing.Point(144, 0)
        Me.CBWin.Margin = New System.Windows.Forms.Padding(0)
        Me.CBWin.Name = "CBWin"
        Me.CBWin.Size = New System.Drawing.Size(45, 20)
        Me.CBWin.TabIndex = 2
        Me.CBWin.Text = "Win"
        Me.CBWin.Values.ExtraText = ""
        Me.CBWin.Values.Image = Nothing
        Me.CBWin.Values.Text = "Win"
        '
        'TB
        '
        Me.TB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TB.BackColor = System.Drawing.SystemColors.Window
        Me.TB.Location = New System.Drawing.Point(192, 0)
        Me.TB.Margin = New System.Windows.Forms.Padding(0)
        Me.TB.Name = "TB"
        Me.TB.ReadOnly = True
        Me.TB.Size = New System.Drawing.Size(90, 20)
        Me.TB.TabIndex = 3
        '
        'HotKeySelector
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.TB)
        Me.Controls.Add(Me.CBWin)
        Me.Controls.Add(Me.CBShift)
        Me.Controls.Add(Me.CBAlt)
        Me.Controls.Add(Me.CBCtrl)
        Me.Name = "HotKeySelector"
        Me.Size = New System.Drawing.Size(285, 20)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents CBCtrl As ComponentFactory.Krypton.Toolkit.KryptonCheckBox
    Private WithEvents CBAlt As ComponentFactory.Krypton.Toolkit.KryptonCheckBox
    Private WithEvents CBShift As ComponentFactory.Krypton.Toolkit.KryptonCheckBox
    Private WithEvents CBWin As ComponentFactory.Krypton.Toolkit.KryptonCheckBox
    Private WithEvents TB As HotKeyTextBox

End Class
