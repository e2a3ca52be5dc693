''' <summary>
''' Trial notice laid over the sign. Its Bounds are the main window's client area; the Region
''' clips it to the notice in the middle, so the sign stays visible around it.
''' </summary>
Public Class FrmTrialMessage

    Private Sub FrmTrialMessage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        pnlNotice.Left = (Me.ClientSize.Width - pnlNotice.Width) \ 2
        pnlNotice.Top = (Me.ClientSize.Height - pnlNotice.Height) \ 2
        Me.Region = New Region(pnlNotice.Bounds)
    End Sub
End Class
