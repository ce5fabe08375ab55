<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PluginForm
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PluginForm))
        Me.glcPathView = New OpenTK.GLControl()
        Me.btnDrives = New System.Windows.Forms.Button()
        Me.btnRoot = New System.Windows.Forms.Button()
        Me.cbFileTypes = New System.Windows.Forms.ComboBox()
        Me.lFolder = New System.Windows.Forms.Label()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.lbFileSelect = New System.Windows.Forms.ListBox()
        Me.tmrViewTimer = New System.Windows.Forms.Timer(Me.components)
        Me.btnRotSave = New System.Windows.Forms.Button()
        Me.rbOpen2 = New System.Windows.Forms.RadioButton()
        Me.rbOpen1 = New System.Windows.Forms.RadioButton()
        Me.btnUser = New System.Windows.Forms.Button()
        Me.lblSelect = New System.Windows.Forms.Label()
        Me.btnResetView = New System.Windows.Forms.Button()
        Me.rbOpen3 = New System.Windows.Forms.RadioButton()
        Me.btnISOView = New System.Windows.Forms.Button()
        Me.glcCompass = New OpenTK.GLControl()
        Me.cbShowDrills = New System.Windows.Forms.CheckBox()
        Me.tbStatusBox = New System.Windows.Forms.TextBox()
        Me.pbUCCompat = New System.Windows.Forms.PictureBox()
        Me.btnError = New System.Windows.Forms.Button()
        Me.btnWarning = New System.Windows.Forms.Button()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pInfo = New System.Windows.Forms.Panel()
        Me.lSizeC = New System.Windows.Forms.Label()
        Me.lSizeB = New System.Windows.Forms.Label()
        Me.lSizeA = New System.Windows.Forms.Label()
        Me.lMaxC = New System.Windows.Forms.Label()
        Me.lMaxB = New System.Windows.Forms.Label()
        Me.lMaxA = New System.Windows.Forms.Label()
        Me.lMinC = New System.Windows.Forms.Label()
        Me.lMinB = New System.Windows.Forms.Label()
        Me.lMinA = New System.Windows.Forms.Label()
        Me.lAxisA = New System.Windows.Forms.Label()
        Me.lAxisB = New System.Windows.Forms.Label()
        Me.lAxisC = New System.Windows.Forms.Label()
        Me.lSizeZ = New System.Windows.Forms.Label()
        Me.lMaxZ = New System.Windows.Forms.Label()
        Me.lMinZ = New System.Windows.Forms.Label()
        Me.lSizeY = New System.Windows.Forms.Label()
        Me.lMaxY = New System.Windows.Forms.Label()
        Me.lMinY = New System.Windows.Forms.Label()
        Me.lSizeX = New System.Windows.Forms.Label()
        Me.lMaxX = New System.Windows.Forms.Label()
        Me.lMinX = New System.Windows.Forms.Label()
        Me.lAxisX = New System.Windows.Forms.Label()
        Me.lAxisY = New System.Windows.Forms.Label()
        Me.lAxisZ = New System.Windows.Forms.Label()
        Me.lSize = New System.Windows.Forms.Label()
        Me.lMaximum = New System.Windows.Forms.Label()
        Me.lMinimum = New System.Windows.Forms.Label()
        Me.pbStatusBar = New UCCNC_QuickView.ProgressBar()
        CType(Me.pbUCCompat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'glcPathView
        '
        Me.glcPathView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.glcPathView.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.glcPathView.BackColor = System.Drawing.Color.Black
        Me.glcPathView.Location = New System.Drawing.Point(12, 9)
        Me.glcPathView.Name = "glcPathView"
        Me.glcPathView.Size = New System.Drawing.Size(448, 631)
        Me.glcPathView.TabIndex = 1
        Me.glcPathView.VSync = True
        '
        'btnDrives
        '
        Me.btnDrives.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDrives.Location = New System.Drawing.Point(714, 364)
        Me.btnDrives.Name = "btnDrives"
        Me.btnDrives.Size = New System.Drawing.Size(58, 21)
        Me.btnDrives.TabIndex = 11
        Me.btnDrives.Text = "Drives"
        Me.ToolTip1.SetToolTip(Me.btnDrives, "Select drive")
        Me.btnDrives.UseVisualStyleBackColor = True
        '
        'btnRoot
        '
        Me.btnRoot.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRoot.Location = New System.Drawing.Point(650, 364)
        Me.btnRoot.Name = "btnRoot"
        Me.btnRoot.Size = New System.Drawing.Size(58, 21)
        Me.btnRoot.TabIndex = 10
        Me.btnRoot.Text = "G:\"
        Me.ToolTip1.SetToolTip(Me.btnRoot, "Select root folder" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Shows current drive)")
        Me.btnRoot.UseVisualStyleBackColor = True
        '
        'cbFileTypes
        '
        Me.cbFileTypes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbFileTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFileTypes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cbFileTypes.FormattingEnabled = True
        Me.cbFileTypes.Items.AddRange(New Object() {"G-Code files", "All files"})
        Me.cbFileTypes.Location = New System.Drawing.Point(466, 365)
        Me.cbFileTypes.Name = "cbFileTypes"
        Me.cbFileTypes.Size = New System.Drawing.Size(110, 21)
        Me.cbFileTypes.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.cbFileTypes, "Select file types")
        '
        'lFolder
        '
        Me.lFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lFolder.AutoSize = True
        Me.lFolder.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lFolder.Location = New System.Drawing.Point(468, 9)
        Me.lFolder.Name = "lFolder"
        Me.lFolder.Size = New System.Drawing.Size(54, 11)
        Me.lFolder.TabIndex = 6
        Me.lFolder.Text = "lFolder"
        Me.ToolTip1.SetToolTip(Me.lFolder, "Current folder")
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.Location = New System.Drawing.Point(586, 364)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(58, 21)
        Me.btnRefresh.TabIndex = 9
        Me.btnRefresh.Text = "Refresh"
        Me.ToolTip1.SetToolTip(Me.btnRefresh, "Refresh file list")
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'lbFileSelect
        '
        Me.lbFileSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbFileSelect.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lbFileSelect.FormattingEnabled = True
        Me.lbFileSelect.ItemHeight = 11
        Me.lbFileSelect.Location = New System.Drawing.Point(466, 25)
        Me.lbFileSelect.Name = "lbFileSelect"
        Me.lbFileSelect.ScrollAlwaysVisible = True
        Me.lbFileSelect.Size = New System.Drawing.Size(306, 334)
        Me.lbFileSelect.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.lbFileSelect, "Select to view" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Double click to open")
        '
        'tmrViewTimer
        '
        Me.tmrViewTimer.Interval = 300
        '
        'btnRotSave
        '
        Me.btnRotSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRotSave.Location = New System.Drawing.Point(672, 496)
        Me.btnRotSave.Name = "btnRotSave"
        Me.btnRotSave.Size = New System.Drawing.Size(100, 23)
        Me.btnRotSave.TabIndex = 39
        Me.btnRotSave.Text = "0°/0° to 3"
        Me.ToolTip1.SetToolTip(Me.btnRotSave, "Set current view to button 3")
        Me.btnRotSave.UseVisualStyleBackColor = True
        '
        'rbOpen2
        '
        Me.rbOpen2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbOpen2.AutoSize = True
        Me.rbOpen2.Location = New System.Drawing.Point(755, 443)
        Me.rbOpen2.Name = "rbOpen2"
        Me.rbOpen2.Size = New System.Drawing.Size(14, 13)
        Me.rbOpen2.TabIndex = 32
        Me.rbOpen2.TabStop = True
        Me.ToolTip1.SetToolTip(Me.rbOpen2, "Autoselect view 2 on preview")
        Me.rbOpen2.UseVisualStyleBackColor = True
        '
        'rbOpen1
        '
        Me.rbOpen1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbOpen1.AutoSize = True
        Me.rbOpen1.Location = New System.Drawing.Point(755, 414)
        Me.rbOpen1.Name = "rbOpen1"
        Me.rbOpen1.Size = New System.Drawing.Size(14, 13)
        Me.rbOpen1.TabIndex = 31
        Me.rbOpen1.TabStop = True
        Me.ToolTip1.SetToolTip(Me.rbOpen1, "Autoselect view 1 on preview")
        Me.rbOpen1.UseVisualStyleBackColor = True
        '
        'btnUser
        '
        Me.btnUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUser.Location = New System.Drawing.Point(672, 467)
        Me.btnUser.Name = "btnUser"
        Me.btnUser.Size = New System.Drawing.Size(79, 23)
        Me.btnUser.TabIndex = 38
        Me.btnUser.Text = "&3: X°/Y°"
        Me.ToolTip1.SetToolTip(Me.btnUser, "Select view 3")
        Me.btnUser.UseVisualStyleBackColor = True
        '
        'lblSelect
        '
        Me.lblSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSelect.AutoSize = True
        Me.lblSelect.Location = New System.Drawing.Point(679, 391)
        Me.lblSelect.Name = "lblSelect"
        Me.lblSelect.Size = New System.Drawing.Size(90, 13)
        Me.lblSelect.TabIndex = 37
        Me.lblSelect.Text = "Select on Open ┐"
        '
        'btnResetView
        '
        Me.btnResetView.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnResetView.Location = New System.Drawing.Point(672, 409)
        Me.btnResetView.Name = "btnResetView"
        Me.btnResetView.Size = New System.Drawing.Size(79, 23)
        Me.btnResetView.TabIndex = 34
        Me.btnResetView.Text = "&1 0°/0°"
        Me.ToolTip1.SetToolTip(Me.btnResetView, "Select view 1")
        Me.btnResetView.UseVisualStyleBackColor = True
        '
        'rbOpen3
        '
        Me.rbOpen3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbOpen3.AutoSize = True
        Me.rbOpen3.Location = New System.Drawing.Point(755, 472)
        Me.rbOpen3.Name = "rbOpen3"
        Me.rbOpen3.Size = New System.Drawing.Size(14, 13)
        Me.rbOpen3.TabIndex = 33
        Me.rbOpen3.TabStop = True
        Me.ToolTip1.SetToolTip(Me.rbOpen3, "Autoselect view 3 on preview")
        Me.rbOpen3.UseVisualStyleBackColor = True
        '
        'btnISOView
        '
        Me.btnISOView.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnISOView.Location = New System.Drawing.Point(672, 438)
        Me.btnISOView.Name = "btnISOView"
        Me.btnISOView.Size = New System.Drawing.Size(79, 23)
        Me.btnISOView.TabIndex = 35
        Me.btnISOView.Text = "&2 25°/20°"
        Me.ToolTip1.SetToolTip(Me.btnISOView, "Select view 2")
        Me.btnISOView.UseVisualStyleBackColor = True
        '
        'glcCompass
        '
        Me.glcCompass.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.glcCompass.BackColor = System.Drawing.Color.Black
        Me.glcCompass.Location = New System.Drawing.Point(466, 390)
        Me.glcCompass.Name = "glcCompass"
        Me.glcCompass.Size = New System.Drawing.Size(100, 100)
        Me.glcCompass.TabIndex = 36
        Me.ToolTip1.SetToolTip(Me.glcCompass, "Compass")
        Me.glcCompass.VSync = True
        '
        'cbShowDrills
        '
        Me.cbShowDrills.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbShowDrills.AutoSize = True
        Me.cbShowDrills.Checked = True
        Me.cbShowDrills.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbShowDrills.Location = New System.Drawing.Point(572, 390)
        Me.cbShowDrills.Name = "cbShowDrills"
        Me.cbShowDrills.Size = New System.Drawing.Size(76, 17)
        Me.cbShowDrills.TabIndex = 41
        Me.cbShowDrills.Text = "Show &drills"
        Me.ToolTip1.SetToolTip(Me.cbShowDrills, "Show or hide drills")
        Me.cbShowDrills.UseVisualStyleBackColor = True
        '
        'tbStatusBox
        '
        Me.tbStatusBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbStatusBox.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.tbStatusBox.Location = New System.Drawing.Point(466, 496)
        Me.tbStatusBox.Multiline = True
        Me.tbStatusBox.Name = "tbStatusBox"
        Me.tbStatusBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbStatusBox.Size = New System.Drawing.Size(200, 53)
        Me.tbStatusBox.TabIndex = 42
        Me.ToolTip1.SetToolTip(Me.tbStatusBox, "Info on events")
        '
        'pbUCCompat
        '
        Me.pbUCCompat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbUCCompat.Image = My.Resources.Resources.ucico
        Me.pbUCCompat.Location = New System.Drawing.Point(741, 523)
        Me.pbUCCompat.Name = "pbUCCompat"
        Me.pbUCCompat.Size = New System.Drawing.Size(26, 26)
        Me.pbUCCompat.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbUCCompat.TabIndex = 45
        Me.pbUCCompat.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbUCCompat, "Green if code can be opened by UCCNC")
        '
        'btnError
        '
        Me.btnError.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnError.Image = My.Resources.Resources.errorico
        Me.btnError.Location = New System.Drawing.Point(709, 523)
        Me.btnError.Name = "btnError"
        Me.btnError.Size = New System.Drawing.Size(26, 26)
        Me.btnError.TabIndex = 44
        Me.ToolTip1.SetToolTip(Me.btnError, "Display errors")
        Me.btnError.UseVisualStyleBackColor = True
        '
        'btnWarning
        '
        Me.btnWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWarning.Image = My.Resources.Resources.warningico
        Me.btnWarning.Location = New System.Drawing.Point(677, 523)
        Me.btnWarning.Name = "btnWarning"
        Me.btnWarning.Size = New System.Drawing.Size(26, 26)
        Me.btnWarning.TabIndex = 43
        Me.ToolTip1.SetToolTip(Me.btnWarning, "Display warnings")
        Me.btnWarning.UseVisualStyleBackColor = True
        '
        'btnOpen
        '
        Me.btnOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOpen.Location = New System.Drawing.Point(572, 409)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(94, 23)
        Me.btnOpen.TabIndex = 47
        Me.btnOpen.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.btnOpen, "Open selected file")
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(572, 438)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(94, 23)
        Me.btnCancel.TabIndex = 48
        Me.btnCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.btnCancel, "Close window")
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 1000
        Me.ToolTip1.ReshowDelay = 100
        '
        'pInfo
        '
        Me.pInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pInfo.Controls.Add(Me.lSizeC)
        Me.pInfo.Controls.Add(Me.lSizeB)
        Me.pInfo.Controls.Add(Me.lSizeA)
        Me.pInfo.Controls.Add(Me.lMaxC)
        Me.pInfo.Controls.Add(Me.lMaxB)
        Me.pInfo.Controls.Add(Me.lMaxA)
        Me.pInfo.Controls.Add(Me.lMinC)
        Me.pInfo.Controls.Add(Me.lMinB)
        Me.pInfo.Controls.Add(Me.lMinA)
        Me.pInfo.Controls.Add(Me.lAxisA)
        Me.pInfo.Controls.Add(Me.lAxisB)
        Me.pInfo.Controls.Add(Me.lAxisC)
        Me.pInfo.Controls.Add(Me.lSizeZ)
        Me.pInfo.Controls.Add(Me.lMaxZ)
        Me.pInfo.Controls.Add(Me.lMinZ)
        Me.pInfo.Controls.Add(Me.lSizeY)
        Me.pInfo.Controls.Add(Me.lMaxY)
        Me.pInfo.Controls.Add(Me.lMinY)
        Me.pInfo.Controls.Add(Me.lSizeX)
        Me.pInfo.Controls.Add(Me.lMaxX)
        Me.pInfo.Controls.Add(Me.lMinX)
        Me.pInfo.Controls.Add(Me.lAxisX)
        Me.pInfo.Controls.Add(Me.lAxisY)
        Me.pInfo.Controls.Add(Me.lAxisZ)
        Me.pInfo.Controls.Add(Me.lSize)
        Me.pInfo.Controls.Add(Me.lMaximum)
        Me.pInfo.Controls.Add(Me.lMinimum)
        Me.pInfo.Location = New System.Drawing.Point(466, 555)
        Me.pInfo.Name = "pInfo"
        Me.pInfo.Size = New System.Drawing.Size(306, 85)
        Me.pInfo.TabIndex = 49
        '
        'lSizeC
        '
        Me.lSizeC.AutoSize = True
        Me.lSizeC.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lSizeC.Location = New System.Drawing.Point(204, 69)
        Me.lSizeC.Name = "lSizeC"
        Me.lSizeC.Size = New System.Drawing.Size(75, 11)
        Me.lSizeC.TabIndex = 27
        Me.lSizeC.Text = "-1234.5678"
        '
        'lSizeB
        '
        Me.lSizeB.AutoSize = True
        Me.lSizeB.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lSizeB.Location = New System.Drawing.Point(204, 58)
        Me.lSizeB.Name = "lSizeB"
        Me.lSizeB.Size = New System.Drawing.Size(75, 11)
        Me.lSizeB.TabIndex = 26
        Me.lSizeB.Text = "-1234.5678"
        '
        'lSizeA
        '
        Me.lSizeA.AutoSize = True
        Me.lSizeA.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lSizeA.Location = New System.Drawing.Point(204, 47)
        Me.lSizeA.Name = "lSizeA"
        Me.lSizeA.Size = New System.Drawing.Size(75, 11)
        Me.lSizeA.TabIndex = 25
        Me.lSizeA.Text = "-1234.5678"
        '
        'lMaxC
        '
        Me.lMaxC.AutoSize = True
        Me.lMaxC.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMaxC.Location = New System.Drawing.Point(123, 69)
        Me.lMaxC.Name = "lMaxC"
        Me.lMaxC.Size = New System.Drawing.Size(75, 11)
        Me.lMaxC.TabIndex = 24
        Me.lMaxC.Text = "-1234.5678"
        '
        'lMaxB
        '
        Me.lMaxB.AutoSize = True
        Me.lMaxB.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMaxB.Location = New System.Drawing.Point(123, 58)
        Me.lMaxB.Name = "lMaxB"
        Me.lMaxB.Size = New System.Drawing.Size(75, 11)
        Me.lMaxB.TabIndex = 23
        Me.lMaxB.Text = "-1234.5678"
        '
        'lMaxA
        '
        Me.lMaxA.AutoSize = True
        Me.lMaxA.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMaxA.Location = New System.Drawing.Point(123, 47)
        Me.lMaxA.Name = "lMaxA"
        Me.lMaxA.Size = New System.Drawing.Size(75, 11)
        Me.lMaxA.TabIndex = 22
        Me.lMaxA.Text = "-1234.5678"
        '
        'lMinC
        '
        Me.lMinC.AutoSize = True
        Me.lMinC.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMinC.Location = New System.Drawing.Point(42, 69)
        Me.lMinC.Name = "lMinC"
        Me.lMinC.Size = New System.Drawing.Size(75, 11)
        Me.lMinC.TabIndex = 21
        Me.lMinC.Text = "-1234.5678"
        '
        'lMinB
        '
        Me.lMinB.AutoSize = True
        Me.lMinB.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMinB.Location = New System.Drawing.Point(42, 58)
        Me.lMinB.Name = "lMinB"
        Me.lMinB.Size = New System.Drawing.Size(75, 11)
        Me.lMinB.TabIndex = 20
        Me.lMinB.Text = "-1234.5678"
        '
        'lMinA
        '
        Me.lMinA.AutoSize = True
        Me.lMinA.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMinA.Location = New System.Drawing.Point(42, 47)
        Me.lMinA.Name = "lMinA"
        Me.lMinA.Size = New System.Drawing.Size(75, 11)
        Me.lMinA.TabIndex = 19
        Me.lMinA.Text = "-1234.5678"
        '
        'lAxisA
        '
        Me.lAxisA.AutoSize = True
        Me.lAxisA.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lAxisA.Location = New System.Drawing.Point(24, 47)
        Me.lAxisA.Name = "lAxisA"
        Me.lAxisA.Size = New System.Drawing.Size(12, 11)
        Me.lAxisA.TabIndex = 18
        Me.lAxisA.Text = "A"
        '
        'lAxisB
        '
        Me.lAxisB.AutoSize = True
        Me.lAxisB.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lAxisB.Location = New System.Drawing.Point(24, 58)
        Me.lAxisB.Name = "lAxisB"
        Me.lAxisB.Size = New System.Drawing.Size(12, 11)
        Me.lAxisB.TabIndex = 17
        Me.lAxisB.Text = "B"
        '
        'lAxisC
        '
        Me.lAxisC.AutoSize = True
        Me.lAxisC.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lAxisC.Location = New System.Drawing.Point(24, 69)
        Me.lAxisC.Name = "lAxisC"
        Me.lAxisC.Size = New System.Drawing.Size(12, 11)
        Me.lAxisC.TabIndex = 16
        Me.lAxisC.Text = "C"
        '
        'lSizeZ
        '
        Me.lSizeZ.AutoSize = True
        Me.lSizeZ.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lSizeZ.Location = New System.Drawing.Point(204, 36)
        Me.lSizeZ.Name = "lSizeZ"
        Me.lSizeZ.Size = New System.Drawing.Size(75, 11)
        Me.lSizeZ.TabIndex = 15
        Me.lSizeZ.Text = "-1234.5678"
        '
        'lMaxZ
        '
        Me.lMaxZ.AutoSize = True
        Me.lMaxZ.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMaxZ.Location = New System.Drawing.Point(123, 36)
        Me.lMaxZ.Name = "lMaxZ"
        Me.lMaxZ.Size = New System.Drawing.Size(75, 11)
        Me.lMaxZ.TabIndex = 14
        Me.lMaxZ.Text = "-1234.5678"
        '
        'lMinZ
        '
        Me.lMinZ.AutoSize = True
        Me.lMinZ.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMinZ.Location = New System.Drawing.Point(42, 36)
        Me.lMinZ.Name = "lMinZ"
        Me.lMinZ.Size = New System.Drawing.Size(75, 11)
        Me.lMinZ.TabIndex = 13
        Me.lMinZ.Text = "-1234.5678"
        '
        'lSizeY
        '
        Me.lSizeY.AutoSize = True
        Me.lSizeY.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lSizeY.Location = New System.Drawing.Point(204, 25)
        Me.lSizeY.Name = "lSizeY"
        Me.lSizeY.Size = New System.Drawing.Size(75, 11)
        Me.lSizeY.TabIndex = 12
        Me.lSizeY.Text = "-1234.5678"
        '
        'lMaxY
        '
        Me.lMaxY.AutoSize = True
        Me.lMaxY.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMaxY.Location = New System.Drawing.Point(123, 25)
        Me.lMaxY.Name = "lMaxY"
        Me.lMaxY.Size = New System.Drawing.Size(75, 11)
        Me.lMaxY.TabIndex = 11
        Me.lMaxY.Text = "-1234.5678"
        '
        'lMinY
        '
        Me.lMinY.AutoSize = True
        Me.lMinY.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMinY.Location = New System.Drawing.Point(42, 25)
        Me.lMinY.Name = "lMinY"
        Me.lMinY.Size = New System.Drawing.Size(75, 11)
        Me.lMinY.TabIndex = 10
        Me.lMinY.Text = "-1234.5678"
        '
        'lSizeX
        '
        Me.lSizeX.AutoSize = True
        Me.lSizeX.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lSizeX.Location = New System.Drawing.Point(204, 14)
        Me.lSizeX.Name = "lSizeX"
        Me.lSizeX.Size = New System.Drawing.Size(75, 11)
        Me.lSizeX.TabIndex = 9
        Me.lSizeX.Text = "-1234.5678"
        '
        'lMaxX
        '
        Me.lMaxX.AutoSize = True
        Me.lMaxX.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMaxX.Location = New System.Drawing.Point(123, 14)
        Me.lMaxX.Name = "lMaxX"
        Me.lMaxX.Size = New System.Drawing.Size(75, 11)
        Me.lMaxX.TabIndex = 8
        Me.lMaxX.Text = "-1234.5678"
        '
        'lMinX
        '
        Me.lMinX.AutoSize = True
        Me.lMinX.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMinX.Location = New System.Drawing.Point(42, 14)
        Me.lMinX.Name = "lMinX"
        Me.lMinX.Size = New System.Drawing.Size(75, 11)
        Me.lMinX.TabIndex = 7
        Me.lMinX.Text = "-1234.5678"
        '
        'lAxisX
        '
        Me.lAxisX.AutoSize = True
        Me.lAxisX.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lAxisX.Location = New System.Drawing.Point(24, 14)
        Me.lAxisX.Name = "lAxisX"
        Me.lAxisX.Size = New System.Drawing.Size(12, 11)
        Me.lAxisX.TabIndex = 5
        Me.lAxisX.Text = "X"
        '
        'lAxisY
        '
        Me.lAxisY.AutoSize = True
        Me.lAxisY.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lAxisY.Location = New System.Drawing.Point(24, 25)
        Me.lAxisY.Name = "lAxisY"
        Me.lAxisY.Size = New System.Drawing.Size(12, 11)
        Me.lAxisY.TabIndex = 4
        Me.lAxisY.Text = "Y"
        '
        'lAxisZ
        '
        Me.lAxisZ.AutoSize = True
        Me.lAxisZ.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lAxisZ.Location = New System.Drawing.Point(24, 36)
        Me.lAxisZ.Name = "lAxisZ"
        Me.lAxisZ.Size = New System.Drawing.Size(12, 11)
        Me.lAxisZ.TabIndex = 3
        Me.lAxisZ.Text = "Z"
        '
        'lSize
        '
        Me.lSize.AutoSize = True
        Me.lSize.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lSize.Location = New System.Drawing.Point(225, 3)
        Me.lSize.Name = "lSize"
        Me.lSize.Size = New System.Drawing.Size(33, 11)
        Me.lSize.TabIndex = 2
        Me.lSize.Text = "Size"
        '
        'lMaximum
        '
        Me.lMaximum.AutoSize = True
        Me.lMaximum.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMaximum.Location = New System.Drawing.Point(133, 3)
        Me.lMaximum.Name = "lMaximum"
        Me.lMaximum.Size = New System.Drawing.Size(54, 11)
        Me.lMaximum.TabIndex = 1
        Me.lMaximum.Text = "Maximum"
        '
        'lMinimum
        '
        Me.lMinimum.AutoSize = True
        Me.lMinimum.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lMinimum.Location = New System.Drawing.Point(52, 3)
        Me.lMinimum.Name = "lMinimum"
        Me.lMinimum.Size = New System.Drawing.Size(54, 11)
        Me.lMinimum.TabIndex = 0
        Me.lMinimum.Text = "Minimum"
        '
        'pbStatusBar
        '
        Me.pbStatusBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbStatusBar.BackColor = System.Drawing.SystemColors.Window
        Me.pbStatusBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbStatusBar.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.pbStatusBar.Location = New System.Drawing.Point(572, 467)
        Me.pbStatusBar.Maximum = 100.0R
        Me.pbStatusBar.Name = "pbStatusBar"
        Me.pbStatusBar.ShowPercent = True
        Me.pbStatusBar.Size = New System.Drawing.Size(94, 23)
        Me.pbStatusBar.TabIndex = 46
        Me.pbStatusBar.Value = 0.0R
        '
        'PluginForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(784, 652)
        Me.Controls.Add(Me.pInfo)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.pbStatusBar)
        Me.Controls.Add(Me.pbUCCompat)
        Me.Controls.Add(Me.btnError)
        Me.Controls.Add(Me.btnWarning)
        Me.Controls.Add(Me.tbStatusBox)
        Me.Controls.Add(Me.cbShowDrills)
        Me.Controls.Add(Me.btnRotSave)
        Me.Controls.Add(Me.rbOpen2)
        Me.Controls.Add(Me.rbOpen1)
        Me.Controls.Add(Me.btnUser)
        Me.Controls.Add(Me.lblSelect)
        Me.Controls.Add(Me.btnResetView)
        Me.Controls.Add(Me.rbOpen3)
        Me.Controls.Add(Me.btnISOView)
        Me.Controls.Add(Me.glcCompass)
        Me.Controls.Add(Me.btnDrives)
        Me.Controls.Add(Me.btnRoot)
        Me.Controls.Add(Me.cbFileTypes)
        Me.Controls.Add(Me.lFolder)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.lbFileSelect)
        Me.Controls.Add(Me.glcPathView)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "PluginForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "QuickView"
        Me.TopMost = True
        CType(Me.pbUCCompat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pInfo.ResumeLayout(False)
        Me.pInfo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents glcPathView As OpenTK.GLControl
    Friend WithEvents btnDrives As System.Windows.Forms.Button
    Friend WithEvents btnRoot As System.Windows.Forms.Button
    Friend WithEvents cbFileTypes As System.Windows.Forms.ComboBox
    Friend WithEvents lFolder As System.Windows.Forms.Label
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents lbFileSelect As System.Windows.Forms.ListBox
    Friend WithEvents tmrViewTimer As System.Windows.Forms.Timer
    Friend WithEvents btnRotSave As System.Windows.Forms.Button
    Friend WithEvents rbOpen2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbOpen1 As System.Windows.Forms.RadioButton
    Friend WithEvents btnUser As System.Windows.Forms.Button
    Friend WithEvents lblSelect As System.Windows.Forms.Label
    Friend WithEvents btnResetView As System.Windows.Forms.Button
    Friend WithEvents rbOpen3 As System.Windows.Forms.RadioButton
    Friend WithEvents btnISOView As System.Windows.Forms.Button
    Friend WithEvents glcCompass As OpenTK.GLControl
    Friend WithEvents cbShowDrills As System.Windows.Forms.CheckBox
    Friend WithEvents tbStatusBox As System.Windows.Forms.TextBox
    Friend WithEvents pbUCCompat As System.Windows.Forms.PictureBox
    Friend WithEvents btnError As System.Windows.Forms.Button
    Friend WithEvents btnWarning As System.Windows.Forms.Button
    Friend WithEvents pbStatusBar As ProgressBar
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pInfo As System.Windows.Forms.Panel
    Friend WithEvents lSizeX As System.Windows.Forms.Label
    Friend WithEvents lMaxX As System.Windows.Forms.Label
    Friend WithEvents lMinX As System.Windows.Forms.Label
    Friend WithEvents lAxisX As System.Windows.Forms.Label
    Friend WithEvents lAxisY As System.Windows.Forms.Label
    Friend WithEvents lAxisZ As System.Windows.Forms.Label
    Friend WithEvents lSize As System.Windows.Forms.Label
    Friend WithEvents lMaximum As System.Windows.Forms.Label
    Friend WithEvents lMinimum As System.Windows.Forms.Label
    Friend WithEvents lSizeZ As System.Windows.Forms.Label
    Friend WithEvents lMaxZ As System.Windows.Forms.Label
    Friend WithEvents lMinZ As System.Windows.Forms.Label
    Friend WithEvents lSizeY As System.Windows.Forms.Label
    Friend WithEvents lMaxY As System.Windows.Forms.Label
    Friend WithEvents lMinY As System.Windows.Forms.Label
    Friend WithEvents lSizeC As System.Windows.Forms.Label
    Friend WithEvents lSizeB As System.Windows.Forms.Label
    Friend WithEvents lSizeA As System.Windows.Forms.Label
    Friend WithEvents lMaxC As System.Windows.Forms.Label
    Friend WithEvents lMaxB As System.Windows.Forms.Label
    Friend WithEvents lMaxA As System.Windows.Forms.Label
    Friend WithEvents lMinC As System.Windows.Forms.Label
    Friend WithEvents lMinB As System.Windows.Forms.Label
    Friend WithEvents lMinA As System.Windows.Forms.Label
    Friend WithEvents lAxisA As System.Windows.Forms.Label
    Friend WithEvents lAxisB As System.Windows.Forms.Label
    Friend WithEvents lAxisC As System.Windows.Forms.Label
End Class
