<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSettingsFileSelector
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSettingsFileSelector))
        Me.pnlBottom = New System.Windows.Forms.Panel
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.pnlTop = New System.Windows.Forms.Panel
        Me.scMain = New System.Windows.Forms.SplitContainer
        Me.lblDirectory = New System.Windows.Forms.Label
        Me.lbFileNames = New System.Windows.Forms.ListBox
        Me.cmsFileSelector = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.rtbDescription = New System.Windows.Forms.RichTextBox
        Me.lblFileName = New System.Windows.Forms.Label
        Me.pbScreenShot = New System.Windows.Forms.PictureBox
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlBottom.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.cmsFileSelector.SuspendLayout()
        CType(Me.pbScreenShot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.cmdCopy)
        Me.pnlBottom.Controls.Add(Me.cmdCancel)
        Me.pnlBottom.Controls.Add(Me.cmdOk)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 701)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(1002, 55)
        Me.pnlBottom.TabIndex = 5
        '
        'cmdCopy
        '
        Me.cmdCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopy.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCopy.Location = New System.Drawing.Point(699, 17)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(97, 26)
        Me.cmdCopy.TabIndex = 4
        Me.cmdCopy.Text = "Copy to &Default"
        Me.cmdCopy.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(933, 17)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(57, 26)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Location = New System.Drawing.Point(833, 17)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(57, 26)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "&Ok"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.scMain)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(1002, 701)
        Me.pnlTop.TabIndex = 6
        '
        'scMain
        '
        Me.scMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.Location = New System.Drawing.Point(0, 0)
        Me.scMain.Name = "scMain"
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.lblDirectory)
        Me.scMain.Panel1.Controls.Add(Me.lbFileNames)
        Me.scMain.Panel1.Padding = New System.Windows.Forms.Padding(8)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.rtbDescription)
        Me.scMain.Panel2.Controls.Add(Me.lblFileName)
        Me.scMain.Panel2.Controls.Add(Me.pbScreenShot)
        Me.scMain.Panel2.Margin = New System.Windows.Forms.Padding(10)
        Me.scMain.Panel2.Padding = New System.Windows.Forms.Padding(10)
        Me.scMain.Size = New System.Drawing.Size(1002, 701)
        Me.scMain.SplitterDistance = 383
        Me.scMain.TabIndex = 5
        '
        'lblDirectory
        '
        Me.lblDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDirectory.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDirectory.Location = New System.Drawing.Point(8, 8)
        Me.lblDirectory.Margin = New System.Windows.Forms.Padding(0)
        Me.lblDirectory.Name = "lblDirectory"
        Me.lblDirectory.Size = New System.Drawing.Size(358, 34)
        Me.lblDirectory.TabIndex = 7
        Me.lblDirectory.Text = "C:\TORROVEL\DigitalSignController\"
        Me.lblDirectory.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbFileNames
        '
        Me.lbFileNames.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbFileNames.ContextMenuStrip = Me.cmsFileSelector
        Me.lbFileNames.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbFileNames.FormattingEnabled = True
        Me.lbFileNames.IntegralHeight = False
        Me.lbFileNames.ItemHeight = 16
        Me.lbFileNames.Location = New System.Drawing.Point(11, 51)
        Me.lbFileNames.Name = "lbFileNames"
        Me.lbFileNames.Size = New System.Drawing.Size(359, 635)
        Me.lbFileNames.TabIndex = 6
        '
        'cmsFileSelector
        '
        Me.cmsFileSelector.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditFileToolStripMenuItem})
        Me.cmsFileSelector.Name = "cmsFileSelector"
        Me.cmsFileSelector.Size = New System.Drawing.Size(153, 48)
        '
        'EditFileToolStripMenuItem
        '
        Me.EditFileToolStripMenuItem.Name = "EditFileToolStripMenuItem"
        Me.EditFileToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.EditFileToolStripMenuItem.Text = "&Edit File"
        '
        'rtbDescription
        '
        Me.rtbDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbDescription.BackColor = System.Drawing.SystemColors.Window
        Me.rtbDescription.ContextMenuStrip = Me.cmsFileSelector
        Me.rtbDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbDescription.Location = New System.Drawing.Point(13, 51)
        Me.rtbDescription.Margin = New System.Windows.Forms.Padding(3, 30, 3, 3)
        Me.rtbDescription.Name = "rtbDescription"
        Me.rtbDescription.ReadOnly = True
        Me.rtbDescription.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbDescription.Size = New System.Drawing.Size(587, 148)
        Me.rtbDescription.TabIndex = 4
        Me.rtbDescription.Text = "This is a description of what the settings will display."
        '
        'lblFileName
        '
        Me.lblFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFileName.ContextMenuStrip = Me.cmsFileSelector
        Me.lblFileName.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFileName.Location = New System.Drawing.Point(13, 8)
        Me.lblFileName.Margin = New System.Windows.Forms.Padding(0, 0, 0, 30)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(587, 37)
        Me.lblFileName.TabIndex = 3
        Me.lblFileName.Text = "DigitalSignControllerSettings.xml"
        Me.lblFileName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbScreenShot
        '
        Me.pbScreenShot.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbScreenShot.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbScreenShot.ContextMenuStrip = Me.cmsFileSelector
        Me.pbScreenShot.Location = New System.Drawing.Point(13, 205)
        Me.pbScreenShot.Name = "pbScreenShot"
        Me.pbScreenShot.Size = New System.Drawing.Size(587, 481)
        Me.pbScreenShot.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbScreenShot.TabIndex = 8
        Me.pbScreenShot.TabStop = False
        '
        'ToolTips
        '
        Me.ToolTips.AutoPopDelay = 10000
        Me.ToolTips.InitialDelay = 500
        Me.ToolTips.IsBalloon = True
        Me.ToolTips.ReshowDelay = 100
        '
        'FrmSettingsFileSelector
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(1002, 756)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.pnlBottom)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSettingsFileSelector"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings File Selector"
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        Me.scMain.ResumeLayout(False)
        Me.cmsFileSelector.ResumeLayout(False)
        CType(Me.pbScreenShot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents rtbDescription As System.Windows.Forms.RichTextBox
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    Friend WithEvents pbScreenShot As System.Windows.Forms.PictureBox
    Friend WithEvents lblDirectory As System.Windows.Forms.Label
    Friend WithEvents lbFileNames As System.Windows.Forms.ListBox
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents cmsFileSelector As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
