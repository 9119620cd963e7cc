Namespace Base

    Partial Public MustInherit Class MainForm
        Inherits BaseForm

        Protected WithEvents MainSplitContainer As Telerik.WinControls.UI.RadSplitContainer
        Protected WithEvents LogoPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Public WithEvents LeftPanel As Telerik.WinControls.UI.SplitPanel
        Friend WithEvents RightPanel As Telerik.WinControls.UI.SplitPanel
        Public WithEvents TopMenu As New RalnoRo.WinForms.Menu.TopMenu
        Public WithEvents LeftMenu As New RalnoRo.WinForms.Menu.LeftMenu
        Protected WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
        Protected WithEvents MenuExpandButton As New RalnoRo.WinForms.Controls.Buttons.Button
        Protected MenuCollapsedLabel As New RalnoRo.WinForms.Controls.Labels.Label
        Protected MenuCollapsedPanel As New RalnoRo.WinForms.Layout.Panels.Panel
        Protected MenuExpandedPanel As New RalnoRo.WinForms.Layout.Panels.Panel
        Public WithEvents ScreenDock As RalnoRo.WinForms.Layout.Screens.ScreenDock
        Protected WithEvents MainStatusStrip As Telerik.WinControls.UI.RadStatusStrip
        Protected WithEvents VersionToolStripLabel As Telerik.WinControls.UI.RadLabelElement
        Protected WithEvents MainToolStripStatusLabel As Telerik.WinControls.UI.RadLabelElement

        Public Sub InitializeComponent()
            Me.MainSplitContainer = New Telerik.WinControls.UI.RadSplitContainer()
            Me.LeftPanel = New Telerik.WinControls.UI.SplitPanel()
            Me.LogoPanel = New RalnoRo.WinForms.Layout.Panels.LayoutPanel()
            Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
            Me.RightPanel = New Telerik.WinControls.UI.SplitPanel()
            Me.ScreenDock = New RalnoRo.WinForms.Layout.Screens.ScreenDock()
            Me.MainStatusStrip = New Telerik.WinControls.UI.RadStatusStrip()
            Me.MainToolStripStatusLabel = New Telerik.WinControls.UI.RadLabelElement()
            Me.VersionToolStripLabel = New Telerik.WinControls.UI.RadLabelElement()

            CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.MainSplitContainer.SuspendLayout()
            CType(Me.LeftPanel, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.LeftPanel.SuspendLayout()
            Me.LogoPanel.SuspendLayout()
            CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.RightPanel, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.RightPanel.SuspendLayout()
            CType(Me.ScreenDock, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.ScreenDock.SuspendLayout()
            CType(Me.MainStatusStrip, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()

            ' MenuExpandButton
            Me.MenuExpandButton.Caption = ">>"
            Me.MenuExpandButton.Name = "MenuExpandButton"
            Me.MenuExpandButton.Height = 28

            ' MenuCollapsedLabel
            Me.MenuCollapsedLabel.Caption = "Menu"
            Me.MenuCollapsedLabel.TextOrientation = System.Windows.Forms.Orientation.Vertical
            Me.MenuCollapsedLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False)

            ' MenuCollapsedPanel

            Me.MenuCollapsedPanel.Visible = False

            Me.MenuCollapsedPanel.Controls.Add(GetCollapsedMenuPanel())
            Me.MenuCollapsedPanel.Size = New System.Drawing.Size(COLLAPSED_MENU_PANEL_WIDTH, 786)
            Me.LeftPanel.Controls.Add(MenuCollapsedPanel)
            Me.LeftPanel.Controls.Add(MenuExpandedPanel)

            '
            'MainSplitContainer
            '
            Me.MainSplitContainer.SplitPanels.Add(Me.LeftPanel)
            Me.MainSplitContainer.SplitPanels.Add(Me.RightPanel)
            Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
            Me.MainSplitContainer.Location = New System.Drawing.Point(0, 20)
            Me.MainSplitContainer.Name = "MainSplitContainer"
            Me.MainSplitContainer.RootElement.MinSize = New System.Drawing.Size(25, 25)
            Me.MainSplitContainer.Size = New System.Drawing.Size(1154, 786)
            Me.MainSplitContainer.SplitterWidth = 0
            Me.MainSplitContainer.TabIndex = 1
            Me.MainSplitContainer.TabStop = False
            Me.MainSplitContainer.Text = "RadSplitContainer1"
            '
            ' MenuExpandedPanel
            '
            Me.MenuExpandedPanel.Controls.Add(Me.LeftMenu)
            Me.MenuExpandedPanel.BackColor = System.Drawing.ColorTranslator.FromHtml("#e1e4e8")
            Me.MenuExpandedPanel.Controls.Add(Me.LogoPanel)
            Me.MenuExpandedPanel.Name = "LeftPanel"
            Me.LeftPanel.SizeInfo.AbsoluteSize = New System.Drawing.Size(EXPANDED_MENU_PANEL_WIDTH, MIN_HEIGHT)
            Me.LeftPanel.SizeInfo.AutoSizeScale = New System.Drawing.SizeF(-0.09757176!, 0.0!)
            Me.LeftPanel.SizeInfo.SizeMode = CType((Telerik.WinControls.UI.Docking.SplitPanelSizeMode.Absolute), Telerik.WinControls.UI.Docking.SplitPanelSizeMode)
            Me.LeftPanel.TabIndex = 0
            Me.LeftPanel.TabStop = False
            Me.LeftPanel.Text = "SplitPanel1"

            '
            ' LogoPanel
            '
            Me.LogoPanel.BackColor = System.Drawing.SystemColors.ControlText
            Me.LogoPanel.Controls.Add(Me.LogoPictureBox)
            Me.LogoPanel.Dock = System.Windows.Forms.DockStyle.Top
            Me.LogoPanel.ForeColor = System.Drawing.SystemColors.ControlText
            Me.LogoPanel.Margin = New System.Windows.Forms.Padding(0)
            Me.LogoPanel.Name = "LogoPanel"
            Me.LogoPanel.Size = New System.Drawing.Size(EXPANDED_MENU_PANEL_WIDTH, 144)
            Me.LogoPanel.TabIndex = 3
            Me.LogoPanel.BorderStyle = System.Windows.Forms.BorderStyle.None
            '
            ' LogoPictureBox
            '
            Me.LogoPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
            Me.LogoPictureBox.Location = New System.Drawing.Point(0, 0)
            Me.LogoPictureBox.Name = "LogoPictureBox"
            Me.LogoPictureBox.Size = New System.Drawing.Size(EXPANDED_MENU_PANEL_WIDTH, 144)
            Me.LogoPictureBox.Margin = New System.Windows.Forms.Padding(0)
            Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
            Me.LogoPictureBox.TabIndex = 1
            Me.LogoPictureBox.TabStop = False
            '
            'RightPanel
            '
            Me.RightPanel.Controls.Add(Me.ScreenDock)
            Me.RightPanel.Name = "RightPanel"
            Me.RightPanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.RightPanel.SizeInfo.AutoSizeScale = New System.Drawing.SizeF(0.09845474!, 0.0!)
            Me.RightPanel.SizeInfo.SizeMode = CType((Telerik.WinControls.UI.Docking.SplitPanelSizeMode.Fill), Telerik.WinControls.UI.Docking.SplitPanelSizeMode)
            Me.RightPanel.TabIndex = 1
            Me.RightPanel.TabStop = False
            Me.RightPanel.Text = "SplitPanel2"
            '
            ' MainStatusStrip
            '
            Me.MainStatusStrip.EnableTheming = False
            Me.MainStatusStrip.Items.AddRange(New Telerik.WinControls.RadItem() {Me.MainToolStripStatusLabel, Me.VersionToolStripLabel})
            Me.MainStatusStrip.Location = New System.Drawing.Point(0, 806)
            Me.MainStatusStrip.Name = "MainStatusStrip"
            Me.MainStatusStrip.Size = New System.Drawing.Size(1154, 24)
            Me.MainStatusStrip.TabIndex = 2
            Me.MainStatusStrip.Text = "RadStatusStrip1"
            '
            ' MainToolStripStatusLabel
            '
            Me.MainToolStripStatusLabel.AutoSize = True
            Me.MainToolStripStatusLabel.AutoSizeMode = Telerik.WinControls.RadAutoSizeMode.WrapAroundChildren
            Me.MainToolStripStatusLabel.Margin = New System.Windows.Forms.Padding(1)
            Me.MainToolStripStatusLabel.Name = "MainToolStripStatusLabel"
            Me.MainStatusStrip.SetSpring(Me.MainToolStripStatusLabel, True)
            Me.MainToolStripStatusLabel.Text = ""
            Me.MainToolStripStatusLabel.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
            Me.MainToolStripStatusLabel.TextWrap = True
            '
            ' VersionToolStripLabel
            '
            Me.VersionToolStripLabel.AutoSize = True
            Me.VersionToolStripLabel.Name = "VersionToolStripLabel"
            Me.MainStatusStrip.SetSpring(Me.VersionToolStripLabel, False)
            Me.VersionToolStripLabel.Text = ""
            Me.VersionToolStripLabel.TextWrap = True

            '
            ' TopMenu
            '
            Me.TopMenu.Location = New System.Drawing.Point(0, 0)
            Me.TopMenu.Name = "TopMenu"
            Me.TopMenu.Size = New System.Drawing.Size(1154, 21)
            Me.TopMenu.TabIndex = 3
            Me.TopMenu.Dock = System.Windows.Forms.DockStyle.Top
            Me.TopMenu.Text = "RadMenu1"
            '
            'MainForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.AutoScroll = True
            Me.ClientSize = New System.Drawing.Size(1154, 830)
            Me.Controls.Add(Me.MainSplitContainer)
            Me.Controls.Add(Me.MainStatusStrip)
            Me.Controls.Add(Me.TopMenu)
            Me.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25!, True, False)
            Me.Name = "MainForm"
            Me.Text = "MainTemplate2"
            CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
            Me.MainSplitContainer.ResumeLayout(False)
            CType(Me.LeftPanel, System.ComponentModel.ISupportInitialize).EndInit()
            Me.LeftPanel.ResumeLayout(False)
            Me.LogoPanel.ResumeLayout(False)
            CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.RightPanel, System.ComponentModel.ISupportInitialize).EndInit()
            Me.RightPanel.ResumeLayout(False)
            CType(Me.ScreenDock, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ScreenDock.ResumeLayout(False)
            CType(Me.MainStatusStrip, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class

End Namespace
