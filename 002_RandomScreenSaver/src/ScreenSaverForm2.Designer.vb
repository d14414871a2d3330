<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScreenSaverForm2
    Inherits CommonForm

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScreenSaverForm2))
        Me.LV = New System.Windows.Forms.ListView()
        Me.ColNum = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColTitle = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColFilepath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColFromConfig = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Msg = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.IML = New System.Windows.Forms.ImageList(Me.components)
        Me.CBInstall = New ComponentFactory.Krypton.Toolkit.KryptonCheckBox()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.ButDown = New ComponentFactory.Krypton.Toolkit.KryptonButton()
        Me.ButUp = New ComponentFactory.Krypton.Toolkit.KryptonButton()
        Me.ButConfig = New ComponentFactory.Krypton.Toolkit.KryptonButton()
        Me.ButPreview = New ComponentFactory.Krypton.Toolkit.KryptonButton()
        Me.CPOptions = New GradientPanel()
        Me.LbInterval = New ComponentFactory.Krypton.Toolkit.KryptonLabel()
        Me.CBRandom = New ComponentFactory.Krypton.Toolkit.KryptonCheckBox()
        Me.NUD = New System.Windows.Forms.NumericUpDown()
        Me.ButCancel = New ComponentFactory.Krypton.Toolkit.KryptonButton()
        Me.ButOK = New ComponentFactory.Krypton.Toolkit.KryptonButton()
        Me.ButDel = New ComponentFactory.Krypton.Toolkit.KryptonButton()
        Me.ButAdd = New ComponentFactory.Krypton.Toolkit.KryptonButton()
        Me.TTH = New CommonTextProvider()
        Me.LbIntro = New ComponentFactory.Krypton.Toolkit.KryptonHeader()
        Me.HP = New HelpProvider()
        Me.CPOptions.SuspendLayout()
        CType(Me.NUD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LbIntro, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LV
        '
        Me.LV.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.LV.CheckBoxes = True
        Me.LV.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColNum, Me.ColTitle, Me.ColFilepath, Me.ColFromConfig, Me.Msg})
        Me.LV.FullRowSelect = True
        Me.LV.HideSelection = False
        Me.LV.Location = New System.Drawing.Point(12, 99)
        Me.LV.Name = "LV"
        Me.LV.Size = New System.Drawing.Size(616, 313)
        Me.LV.SmallImageList = Me.IML
        Me.LV.TabIndex = 2
        Me.LV.UseCompatibleStateImageBehavior = False
        Me.LV.View = System.Windows.Forms.View.Details
        '
        'ColNum
        '
        Me.ColNum.Text = ""
        Me.ColNum.Width = 40
        '
        'ColTitle
        '
        Me.ColTitle.Text = "#"
        Me.ColTitle.Width = 30
        '
        'ColFilepath
        '
        Me.TTH.SetCommonText(Me.ColFilepath, CType(34, MineLor.CommonText))
        Me.ColFilepath.Text = "Tên"
        Me.ColFilepath.Width = 150
        '
        'ColFromConfig
        '
        Me.TTH.SetCommonText(Me.ColFromConfig, CType(41, MineLor.CommonText))
        Me.ColFromConfig.Text = "Đường dẫn"
        Me.ColFromConfig.Width = 250
        '
        'Msg
        '
        Me.Msg.Text = "Được thêm vào do mặc định"
        '
        'IML
        '
        Me.IML.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.IML.ImageSize = New System.Drawing.Size(16, 16)
        Me.IML.TransparentColor = System.Drawing.Color.Transparent
        '
        'CBInstall
        '
        Me.CBInstall.Checked = False
        Me.CBInstall.CheckState = System.Windows.Forms.CheckState.Unchecked
        Me.CBInstall.Location = New System.Drawing.Point(12, 76)
        Me.CBInstall.Name = "CBInstall"
        Me.CBInstall.Size = New System.Drawing.Size(230, 20)
        Me.CBInstall.TabIndex = 3
        Me.CBInstall.Text = "Dùng 'RegToy - Random ScreenSaver'"
        Me.CBInstall.Values.ExtraText = ""
        Me.CBInstall.Values.Image = Nothing
        Me.CBInstall.Values.Text = "Dùng 'RegToy - Random ScreenSaver'"
        '
        'OFD
        '
        Me.OFD.Filter = "*.scr|*.scr|*.exe|*.exe"
        Me.OFD.Multiselect = True
        '
        'ButDown
        '
        Me.ButDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TTH.SetCommonText(Me.ButDown, CType(17, MineLor.CommonText))
        Me.ButDown.Location = New System.Drawing.Point(255, 418)
        Me.ButDown.Name = "ButDown"
        Me.ButDown.Size = New System.Drawing.Size(75, 24)
        Me.ButDown.TabIndex = 28
        Me.ButDown.Text = "Xuống"
        Me.ButDown.Values.ExtraText = ""
        Me.ButDown.Values.Image = Nothing
        Me.ButDown.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.ButDown.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.ButDown.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.ButDown.Values.Text = "Xuống"
        '
        'ButUp
        '
        Me.ButUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TTH.SetCommonText(Me.ButUp, CType(65, MineLor.CommonText))
        Me.ButUp.Location = New System.Drawing.Point(174, 418)
        Me.ButUp.Name = "ButUp"
        Me.ButUp.Size = New System.Drawing.Size(75, 24)
        Me.ButUp.TabIndex = 27
        Me.ButUp.Text = "Lên"
        Me.ButUp.Values.ExtraText = ""
        Me.ButUp.Values.Image = Nothing
        Me.ButUp.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.ButUp.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.ButUp.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.ButUp.Values.Text = "Lên"
        '
        'ButConfig
        '
        Me.ButConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TTH.SetCommonText(Me.ButConfig, CType(39, MineLor.CommonText))
        Me.ButConfig.Location = New System.Drawing.Point(530, 418)
        Me.ButConfig.Name = "ButConfig"
        Me.ButConfig.Size = New System.Drawing.Size(100, 24)
        Me.ButConfig.TabIndex = 23
        Me.ButConfig.Text = "Lựa chọn"
        Me.ButConfig.Values.ExtraText = ""
        Me.ButConfig.Values.Image = Nothing
        Me.ButConfig.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.ButConfig.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.ButConfig.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.ButConfig.Values.Text = "Lựa chọn"
        '
        'ButPreview
        '
        Me.ButPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TTH.SetCommonText(Me.ButPreview, CType(43, MineLor.CommonText))
        Me.ButPreview.Location = New System.Drawing.Point(424, 418)
        Me.ButPreview.Name = "ButPreview"
        Me.ButPreview.Size = New System.Drawing.Size(100, 24)
        Me.ButPreview.TabIndex = 22
        Me.ButPreview.Text = "Xem thử"
        Me.ButPreview.Values.ExtraText = ""
        Me.ButPreview.Values.Image = Nothing
        Me.ButPreview.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.ButPreview.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.ButPreview.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.ButPreview.Values.Text = "Xem thử"
        '
        'CPOptions
        '
        Me.CPOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CPOptions.Controls.Add(Me.LbInterval)
        Me.CPOptions.Controls.Add(Me.CBRandom)
        Me.CPOptions.Controls.Add(Me.NUD)
        Me.CPOptions.Location = New System.Drawing.Point(12, 447)
        Me.CPOptions.Name = "CPOptions"
        Me.CPOptions.Padding = New System.Windows.Forms.Padding(3)
        Me.CPOptions.Size = New System.Drawing.Size(400, 65)
        Me.CPOptions.TabIndex = 21
        '
        'LbInterval
        '
        Me.HP.SetHelpTopic(Me.LbInterval, 1)
        Me.LbInterval.Location = New System.Drawing.Point(9, 6)
        Me.LbInterval.Name = "LbInterval"
        Me.LbInterval.Size = New System.Drawing.Size(147, 20)
        Me.LbInterval.TabIndex = 16
        Me.LbInterval.Text = "Khoảng thời gian ( phút )"
        Me.LbInterval.Values.ExtraText = ""
        Me.LbInterval.Values.Image = Nothing
        Me.LbInterval.Values.Text = "Khoảng thời gian ( phút )"
        '
        'CBRandom
        '
        Me.CBRandom.Checked = False
        Me.CBRandom.CheckState = System.Windows.Forms.CheckState.Unchecked
        Me.CBRandom.Location = New System.Drawing.Point(9, 32)
        Me.CBRandom.Name = "CBRandom"
        Me.CBRandom.Size = New System.Drawing.Size(266, 20)
        Me.CBRandom.TabIndex = 1
        Me.CBRandom.Text = "Đổi ScreenSaver ngẫu nhiên ( 0 theo thứ tự )"
        Me.CBRandom.Values.ExtraText = ""
        Me.CBRandom.Values.Image = Nothing
        Me.CBRandom.Values.Text = "Đổi ScreenSaver ngẫu nhiên ( 0 theo thứ tự )"
        '
        'NUD
        '
        Me.HP.SetHelpTopic(Me.NUD, 1)
        Me.HP.SetHelpSection(Me.NUD, 1)
        Me.NUD.Location = New System.Drawing.Point(162, 6)
        Me.NUD.Maximum = New Decimal(New Integer() {86400, 0, 0, 0})
        Me.NUD.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NUD.Name = "NUD"
        Me.NUD.Size = New System.Drawing.Size(50, 20)
        Me.NUD.TabIndex = 15
        Me.NUD.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NUD.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ButCancel
        '
        Me.ButCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TTH.SetCommonText(Me.ButCancel, CType(7, MineLor.CommonText))
        Me.ButCancel.Location = New System.Drawing.Point(530, 488)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(100, 24)
        Me.ButCancel.TabIndex = 20
        Me.ButCancel.Text = "Hủy bỏ"
        Me.ButCancel.Values.ExtraText = ""
        Me.ButCancel.Values.Image = Nothing
        Me.ButCancel.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.ButCancel.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.ButCancel.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.ButCancel.Values.Text = "Hủy bỏ"
        '
        'ButOK
        '
        Me.ButOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TTH.SetCommonText(Me.ButOK, CType(4, MineLor.CommonText))
        Me.ButOK.Location = New System.Drawing.Point(424, 488)
        Me.ButOK.Name = "ButOK"
        Me.ButOK.Size = New System.Drawing.Size(100, 24)
        Me.ButOK.TabIndex = 19
        Me.ButOK.Text = "Chấp nhận"
        Me.ButOK.Values.ExtraText = ""
        Me.ButOK.Values.Image = Nothing
        Me.ButOK.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.ButOK.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.ButOK.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.ButOK.Values.Text = "Chấp nhận"
        '
        'ButDel
        '
        Me.ButDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TTH.SetCommonText(Me.ButDel, CType(13, MineLor.CommonText))
        Me.ButDel.Location = New System.Drawing.Point(93, 418)
        Me.ButDel.Name = "ButDel"
        Me.ButDel.Size = New System.Drawing.Size(75, 24)
        Me.ButDel.TabIndex = 17
        Me.ButDel.Text = "Xóa"
        Me.ButDel.Values.ExtraText = ""
        Me.ButDel.Values.Image = Nothing
        Me.ButDel.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.ButDel.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.ButDel.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.ButDel.Values.Text = "Xóa"
        '
        'ButAdd
        '
        Me.ButAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TTH.SetCommonText(Me.ButAdd, CType(1, MineLor.CommonText))
        Me.ButAdd.Location = New System.Drawing.Point(12, 418)
        Me.ButAdd.Name = "ButAdd"
        Me.ButAdd.Size = New System.Drawing.Size(75, 24)
        Me.ButAdd.TabIndex = 16
        Me.ButAdd.Text = "Thêm"
        Me.ButAdd.Values.ExtraText = ""
        Me.ButAdd.Values.Image = Nothing
        Me.ButAdd.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.ButAdd.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.ButAdd.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.ButAdd.Values.Text = "Thêm"
        '
        'LbIntro
        '
        Me.LbIntro.AutoSize = False
        Me.LbIntro.Dock = System.Windows.Forms.DockStyle.Top
        Me.LbIntro.HeaderStyle = CType(2, ComponentFactory.Krypton.Toolkit.HeaderStyle)
        Me.LbIntro.Location = New System.Drawing.Point(0, 0)
        Me.LbIntro.Name = "LbIntro"
        Me.LbIntro.Size = New System.Drawing.Size(640, 70)
        Me.LbIntro.TabIndex = 31
        Me.LbIntro.Text = resources.GetString("LbIntro.Text")
        Me.LbIntro.Values.Description = ""
        Me.LbIntro.Values.Heading = resources.GetString("LbIntro.Values.Heading")
        Me.LbIntro.Values.Image = Nothing
        '
        'ScreenSaverForm2
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(640, 524)
        Me.Controls.Add(Me.LbIntro)
        Me.Controls.Add(Me.ButDown)
        Me.Controls.Add(Me.CPOptions)
        Me.Controls.Add(Me.ButConfig)
        Me.Controls.Add(Me.ButPreview)
        Me.Controls.Add(Me.ButUp)
        Me.Controls.Add(Me.ButCancel)
        Me.Controls.Add(Me.ButOK)
        Me.Controls.Add(Me.ButDel)
        Me.Controls.Add(Me.ButAdd)
        Me.Controls.Add(Me.CBInstall)
        Me.Controls.Add(Me.LV)
        Me.MinimumSize = New System.Drawing.Size(656, 560)
        Me.Name = "MainForm"
        Me.Text = "RegToy - Random ScreenSaver"
        Me.CPOptions.ResumeLayout(False)
        Me.CPOptions.PerformLayout()
        CType(Me.NUD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LbIntro, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents NUD As System.Windows.Forms.NumericUpDown
    Private WithEvents ColNum As System.Windows.Forms.ColumnHeader
    Private WithEvents ColTitle As System.Windows.Forms.ColumnHeader
    Private WithEvents LV As System.Windows.Forms.ListView
    Private WithEvents ButAdd As ComponentFactory.Krypton.Toolkit.KryptonButton
    Private WithEvents ButDel As ComponentFactory.Krypton.Toolkit.KryptonButton
    Private WithEvents CBRandom As ComponentFactory.Krypton.Toolkit.KryptonCheckBox
    Private WithEvents CBInstall As ComponentFactory.Krypton.Toolkit.KryptonCheckBox
    Private WithEvents IML As System.Windows.Forms.ImageList
    Private WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Private WithEvents ButOK As ComponentFactory.Krypton.Toolkit.KryptonButton
    Private WithEvents ButCancel As ComponentFactory.Krypton.Toolkit.KryptonButton
    Private WithEvents CPOptions As GradientPanel
    Private WithEvents ButPreview As ComponentFactory.Krypton.Toolkit.KryptonButton
    Private WithEvents ButConfig As ComponentFactory.Krypton.Toolkit.KryptonButton
    Private WithEvents Msg As System.Windows.Forms.ColumnHeader
    Private WithEvents ColFilepath As System.Windows.Forms.ColumnHeader
    Private WithEvents ColFromConfig As System.Windows.Forms.ColumnHeader
    Private WithEvents TTH As CommonTextProvider
    Private WithEvents ButDown As ComponentFactory.Krypton.Toolkit.KryptonButton
    Private WithEvents ButUp As ComponentFactory.Krypton.Toolkit.KryptonButton
    Private WithEvents LbIntro As ComponentFactory.Krypton.Toolkit.KryptonHeader
    Private WithEvents LbInterval As ComponentFactory.Krypton.Toolkit.KryptonLabel
    Private WithEvents HP As HelpProvider

End Class
