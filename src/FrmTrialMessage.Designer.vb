<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTrialMessage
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlNotice = New System.Windows.Forms.Panel
        Me.pbBadge = New System.Windows.Forms.PictureBox
        Me.lblTrial = New System.Windows.Forms.Label
        Me.pnlNotice.SuspendLayout()
        CType(Me.pbBadge, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlNotice
        '
        Me.pnlNotice.BackColor = System.Drawing.Color.LightYellow
        Me.pnlNotice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlNotice.Controls.Add(Me.pbBadge)
        Me.pnlNotice.Controls.Add(Me.lblTrial)
        Me.pnlNotice.Location = New System.Drawing.Point(0, 0)
        Me.pnlNotice.Name = "pnlNotice"
        Me.pnlNotice.Size = New System.Drawing.Size(380, 100)
        '
        'pbBadge
        '
        Me.pbBadge.Image = Global.DigitalSignController.My.Resources.KSbadge
        Me.pbBadge.Location = New System.Drawing.Point(10, 10)
        Me.pbBadge.Name = "pbBadge"
        Me.pbBadge.Size = New System.Drawing.Size(80, 80)
        Me.pbBadge.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'lblTrial
        '
        Me.lblTrial.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblTrial.Location = New System.Drawing.Point(100, 10)
        Me.lblTrial.Name = "lblTrial"
        Me.lblTrial.Size = New System.Drawing.Size(270, 80)
        Me.lblTrial.Text = "Trial Version" & vbCrLf & "Right-click and choose Enter License Code to register."
        Me.lblTrial.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FrmTrialMessage
        '
        Me.ClientSize = New System.Drawing.Size(380, 100)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlNotice)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FrmTrialMessage"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Trial Version"
        Me.pnlNotice.ResumeLayout(False)
        CType(Me.pbBadge, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlNotice As System.Windows.Forms.Panel
    Friend WithEvents pbBadge As System.Windows.Forms.PictureBox
    Friend WithEvents lblTrial As System.Windows.Forms.Label
End Class
