<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmProdID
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
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblProdID = New System.Windows.Forms.Label
        Me.lblSerNum = New System.Windows.Forms.Label
        Me.txtProdID = New System.Windows.Forms.MaskedTextBox
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.txtSerNum = New System.Windows.Forms.MaskedTextBox
        Me.txtVersion = New System.Windows.Forms.MaskedTextBox
        Me.SuspendLayout()
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(31, 32)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(111, 24)
        Me.lblVersion.TabIndex = 0
        Me.lblVersion.Text = "Version:"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblProdID
        '
        Me.lblProdID.Location = New System.Drawing.Point(31, 120)
        Me.lblProdID.Name = "lblProdID"
        Me.lblProdID.Size = New System.Drawing.Size(111, 24)
        Me.lblProdID.TabIndex = 4
        Me.lblProdID.Text = "Product ID:"
        Me.lblProdID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSerNum
        '
        Me.lblSerNum.Location = New System.Drawing.Point(31, 70)
        Me.lblSerNum.Name = "lblSerNum"
        Me.lblSerNum.Size = New System.Drawing.Size(111, 28)
        Me.lblSerNum.TabIndex = 2
        Me.lblSerNum.Text = "Serial Number:"
        Me.lblSerNum.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProdID
        '
        Me.txtProdID.AsciiOnly = True
        Me.txtProdID.BeepOnError = True
        Me.txtProdID.Location = New System.Drawing.Point(148, 124)
        Me.txtProdID.Mask = ">AAAAA-AAAAA-AAAAA-AAAAA-AAAAA "
        Me.txtProdID.Name = "txtProdID"
        Me.txtProdID.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.txtProdID.Size = New System.Drawing.Size(198, 20)
        Me.txtProdID.TabIndex = 5
        Me.txtProdID.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(50, 183)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(92, 33)
        Me.cmdOk.TabIndex = 6
        Me.cmdOk.Text = "&Ok"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(227, 183)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(119, 33)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'txtSerNum
        '
        Me.txtSerNum.Location = New System.Drawing.Point(148, 75)
        Me.txtSerNum.Mask = "9999999"
        Me.txtSerNum.Name = "txtSerNum"
        Me.txtSerNum.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.txtSerNum.Size = New System.Drawing.Size(78, 20)
        Me.txtSerNum.TabIndex = 3
        Me.txtSerNum.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'txtVersion
        '
        Me.txtVersion.Location = New System.Drawing.Point(148, 35)
        Me.txtVersion.Mask = "9.99"
        Me.txtVersion.Name = "txtVersion"
        Me.txtVersion.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.txtVersion.Size = New System.Drawing.Size(59, 20)
        Me.txtVersion.TabIndex = 8
        Me.txtVersion.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'FrmProdID
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(392, 237)
        Me.Controls.Add(Me.txtVersion)
        Me.Controls.Add(Me.txtSerNum)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.txtProdID)
        Me.Controls.Add(Me.lblSerNum)
        Me.Controls.Add(Me.lblProdID)
        Me.Controls.Add(Me.lblVersion)
        Me.Name = "FrmProdID"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Digital Sign Controller License Code"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblProdID As System.Windows.Forms.Label
    Friend WithEvents lblSerNum As System.Windows.Forms.Label
    Friend WithEvents txtProdID As System.Windows.Forms.MaskedTextBox
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents txtSerNum As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtVersion As System.Windows.Forms.MaskedTextBox
End Class
