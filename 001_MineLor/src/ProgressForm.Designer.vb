<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PB = New System.Windows.Forms.ProgressBar
        Me.ButCancel = New ComponentFactory.Krypton.Toolkit.KryptonButton
        Me.ButPause = New ComponentFactory.Krypton.Toolkit.KryptonButton
        Me.P = New ComponentFactory.Krypton.Toolkit.KryptonPanel
        Me.L = New ComponentFactory.Krypton.Toolkit.KryptonLabel
        Me.Mover = New FormMover
        CType(Me.P, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.P.SuspendLayout()
        Me.SuspendLayout()
        '
        'PB
        '
        Me.PB.Location = New System.Drawing.Point(12, 68)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(276, 15)
        Me.PB.TabIndex = 0
        '
        'ButCancel
        '
        Me.ButCancel.Location = New System.Drawing.Point(213, 89)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 24)
        Me.ButCancel.TabIndex = 1
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.Values.ExtraText = ""
        Me.ButCancel.Values.Image = Nothing
        Me.ButCancel.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.ButCancel.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.ButCancel.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.ButCancel.Values.Text = "Cancel"
        Me.ButCancel.Visible = False
        '
        'ButPause
        '
        Me.ButPause.Location = New System.Drawing.Point(132, 89)
        Me.ButPause.Name = "ButPause"
        Me.ButPause.Size = New System.Drawing.Size(75, 24)
        Me.ButPause.TabIndex = 2
        Me.ButPause.Text = "Pause"
        Me.ButPause.Values.ExtraText = ""
        Me.ButPause.Values.Image = Nothing
        Me.ButPause.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.ButPause.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.ButPause.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.ButPause.Values.Text = "Pause"
        Me.ButPause.Visible = False
        '
        'P
        '
        Me.P.Controls.Add(Me.ButCancel)
        Me.P.Controls.Add(Me.L)
        Me.P.Controls.Add(Me.ButPause)
        Me.P.Controls.Add(Me.PB)
        Me.P.Dock = System.Windows.Forms.DockStyle.Fill
        Me.P.Location = New System.Drawing.Point(0, 0)
        Me.Mover.SetMovable(Me.P, True)
        Me.P.Name = "P"
        Me.P.Size = New System.Drawing.Size(300, 125)
        Me.P.StateCommon.ColorStyle = CType(44, ComponentFactory.Krypton.Toolkit.PaletteColorStyle)
        Me.P.TabIndex = 3
        '
        'L
        '
        Me.L.AutoSize = False
        Me.L.Location = New System.Drawing.Point(12, 12)
        Me.Mover.SetMovable(Me.L, True)
        Me.L.Name = "L"
        Me.L.Size = New System.Drawing.Size(276, 47)
        Me.L.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near
        Me.L.StateCommon.ShortText.TextV = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near
        Me.L.TabIndex = 3
        Me.L.Values.ExtraText = ""
        Me.L.Values.Image = Nothing
        Me.L.Values.Text = ""
        '
        'ProgressForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(300, 125)
        Me.ControlBox = False
        Me.Controls.Add(Me.P)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProgressForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        CType(Me.P, System.ComponentModel.ISupportInitialize).EndInit()
        Me.P.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents PB As System.Windows.Forms.ProgressBar
    Private WithEvents ButCancel As ComponentFactory.Krypton.Toolkit.KryptonButton
    Private WithEvents ButPause As ComponentFactory.Krypton.Toolkit.KryptonButton
    Private WithEvents L As ComponentFactory.Krypton.Toolkit.KryptonLabel
    Private WithEvents P As ComponentFactory.Krypton.Toolkit.KryptonPanel
    Private WithEvents Mover As FormMover
End Class
