''' <summary>
''' Trial notice laid over the sign. The callers give it the main window's client area as Bounds;
''' the notice keeps its own size and is centred in that area, so the sign stays visible and live
''' around it (a form Region under Mono only clips painting and would freeze the sign beneath).
''' </summary>
Public Class FrmTrialMessage

    Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As BoundsSpecified)
        If pnlNotice IsNot Nothing Then
            x += (width - pnlNotice.Width) \ 2
            y += (height - pnlNotice.Height) \ 2
            width = pnlNotice.Width
            height = pnlNotice.Height
        End If
        MyBase.SetBoundsCore(x, y, width, height, specified)
    End Sub
End Class
