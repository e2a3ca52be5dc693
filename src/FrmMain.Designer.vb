<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Me.tmrFileChanges = New System.Windows.Forms.Timer(Me.components)
        Me.cmsMain = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSizeMinimized = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSizeNormal = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSizeNoBorders = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSizeMaximized = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSizeFullScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiEditMode = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiInputFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiEditFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiReloadSettingsFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRegCode = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmrLoadNextVideo = New System.Windows.Forms.Timer(Me.components)
        Me.tmrTrialMessage = New System.Windows.Forms.Timer(Me.components)
        Me.cmsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrFileChanges
        '
        Me.tmrFileChanges.Interval = 500
        '
        'cmsMain
        '
        Me.cmsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SizeToolStripMenuItem, Me.ToolStripSeparator2, Me.tsmiEditMode, Me.tsmiInputFolder, Me.tsmiEditFile, Me.tsmiReloadSettingsFile, Me.tsmiSettings, Me.tsmiRegCode, Me.ToolStripSeparator1, Me.tsmiExit})
        Me.cmsMain.Name = "cmsMain"
        Me.cmsMain.ShowCheckMargin = True
        Me.cmsMain.ShowImageMargin = False
        Me.cmsMain.Size = New System.Drawing.Size(190, 192)
        '
        'SizeToolStripMenuItem
        '
        Me.SizeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiSizeMinimized, Me.tsmiSizeNormal, Me.tsmiSizeNoBorders, Me.tsmiSizeMaximized, Me.tsmiSizeFullScreen})
        Me.SizeToolStripMenuItem.Name = "SizeToolStripMenuItem"
        Me.SizeToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.SizeToolStripMenuItem.Text = "Si&ze"
        '
        'tsmiSizeMinimized
        '
        Me.tsmiSizeMinimized.Name = "tsmiSizeMinimized"
        Me.tsmiSizeMinimized.Size = New System.Drawing.Size(138, 22)
        Me.tsmiSizeMinimized.Text = "Mi&nimized"
        '
        'tsmiSizeNormal
        '
        Me.tsmiSizeNormal.Name = "tsmiSizeNormal"
        Me.tsmiSizeNormal.Size = New System.Drawing.Size(138, 22)
        Me.tsmiSizeNormal.Text = "No&rmal"
        '
        'tsmiSizeNoBorders
        '
        Me.tsmiSizeNoBorders.Name = "tsmiSizeNoBorders"
        Me.tsmiSizeNoBorders.Size = New System.Drawing.Size(138, 22)
        Me.tsmiSizeNoBorders.Text = "No &Borders"
        '
        'tsmiSizeMaximized
        '
        Me.tsmiSizeMaximized.Name = "tsmiSizeMaximized"
        Me.tsmiSizeMaximized.Size = New System.Drawing.Size(138, 22)
        Me.tsmiSizeMaximized.Text = "Ma&ximized"
        '
        'tsmiSizeFullScreen
        '
        Me.tsmiSizeFullScreen.Name = "tsmiSizeFullScreen"
        Me.tsmiSizeFullScreen.Size = New System.Drawing.Size(138, 22)
        Me.tsmiSizeFullScreen.Text = "&FullScreen"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(186, 6)
        '
        'tsmiEditMode
        '
        Me.tsmiEditMode.Enabled = False
        Me.tsmiEditMode.Name = "tsmiEditMode"
        Me.tsmiEditMode.Size = New System.Drawing.Size(189, 22)
        Me.tsmiEditMode.Text = "&Edit Mode"
        '
        'tsmiInputFolder
        '
        Me.tsmiInputFolder.Name = "tsmiInputFolder"
        Me.tsmiInputFolder.Size = New System.Drawing.Size(189, 22)
        Me.tsmiInputFolder.Text = "View Input Folder..."
        '
        'tsmiEditFile
        '
        Me.tsmiEditFile.Name = "tsmiEditFile"
        Me.tsmiEditFile.Size = New System.Drawing.Size(189, 22)
        Me.tsmiEditFile.Text = "&Edit Settings File"
        '
        'tsmiReloadSettingsFile
        '
        Me.tsmiReloadSettingsFile.Name = "tsmiReloadSettingsFile"
        Me.tsmiReloadSettingsFile.Size = New System.Drawing.Size(189, 22)
        Me.tsmiReloadSettingsFile.Text = "&Reload Settings File"
        '
        'tsmiSettings
        '
        Me.tsmiSettings.Name = "tsmiSettings"
        Me.tsmiSettings.Size = New System.Drawing.Size(189, 22)
        Me.tsmiSettings.Text = "&Select Settings File..."
        '
        'tsmiRegCode
        '
        Me.tsmiRegCode.Name = "tsmiRegCode"
        Me.tsmiRegCode.Size = New System.Drawing.Size(189, 22)
        Me.tsmiRegCode.Text = "Enter &License Code..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(186, 6)
        '
        'tsmiExit
        '
        Me.tsmiExit.Name = "tsmiExit"
        Me.tsmiExit.Size = New System.Drawing.Size(189, 22)
        Me.tsmiExit.Text = "E&xit"
        '
        'tmrLoadNextVideo
        '
        Me.tmrLoadNextVideo.Interval = 10
        '
        'tmrTrialMessage
        '
        Me.tmrTrialMessage.Interval = 1000
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1026, 586)
        Me.ContextMenuStrip = Me.cmsMain
        Me.KeyPreview = True
        Me.Name = "FrmMain"
        Me.Text = "Digital Sign Controller for Keystroke POS"
        Me.cmsMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmrFileChanges As System.Windows.Forms.Timer
    Friend WithEvents cmsMain As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiEditMode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSizeMinimized As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSizeNormal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSizeMaximized As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSizeFullScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tmrLoadNextVideo As System.Windows.Forms.Timer
    Friend WithEvents tmrTrialMessage As System.Windows.Forms.Timer
    Friend WithEvents tsmiRegCode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSizeNoBorders As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiInputFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiEditFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiReloadSettingsFile As System.Windows.Forms.ToolStripMenuItem
End Class
