' Stand-in for the Windows Media Player ActiveX control (AxWMPLib / WMPLib), which can't be had
' here. It is a plain Control that "plays" a file for a fixed time: it raises PlayStateChange as
' the real control does, reports a picture's size through currentMedia and paints the picture (or
' the file name), so a screen shows what plays. No sound or video is decoded.
Imports System.IO

Namespace WMPLib

    Public Enum WMPPlayState
        wmppsUndefined = 0
        wmppsStopped = 1
        wmppsPlaying = 3
        wmppsMediaEnded = 8
        wmppsTransitioning = 9
    End Enum

    Public Class WMPSettings
        Friend LoopMode As Boolean
        ''' <summary>
        ''' mute and volume are only stored; this stub never reads them, whereas the real control
        ''' applies them to the sound it plays.
        ''' </summary>
        Public Property mute As Boolean
        Public Property volume As Integer = 50

        Public Sub setMode(ByVal bstrMode As String, ByVal varfMode As Boolean)
            If String.Equals(bstrMode, "loop", StringComparison.OrdinalIgnoreCase) Then LoopMode = varfMode
        End Sub
    End Class

    Public Class WMPControls
        Private ReadOnly mPlayer As AxWMPLib.AxWindowsMediaPlayer

        Friend Sub New(ByVal player As AxWMPLib.AxWindowsMediaPlayer)
            mPlayer = player
        End Sub

        Public Sub play()
            mPlayer.Play()
        End Sub

        Public Sub [stop]()
            mPlayer.StopPlaying()
        End Sub
    End Class

    Public Class WMPMedia
        Friend Picture As Image
        Public ReadOnly Property imageSourceWidth As Integer
            Get
                Return If(Picture Is Nothing, 0, Picture.Width)
            End Get
        End Property
        Public ReadOnly Property imageSourceHeight As Integer
            Get
                Return If(Picture Is Nothing, 0, Picture.Height)
            End Get
        End Property
    End Class

End Namespace

Namespace AxWMPLib

    Public Class _WMPOCXEvents_PlayStateChangeEvent
        Public newState As Integer
        Public Sub New(ByVal newState As Integer)
            Me.newState = newState
        End Sub
    End Class

    Public Delegate Sub _WMPOCXEvents_PlayStateChangeEventHandler(ByVal sender As Object, ByVal e As _WMPOCXEvents_PlayStateChangeEvent)

    Public Class AxWindowsMediaPlayer
        Inherits Control

        ''' <summary>How long one file "plays" before it ends, in milliseconds.</summary>
        Friend Const PlayTime As Integer = 2000

        Private mURL As String = ""
        Private ReadOnly mTimer As New Timer With {.Interval = PlayTime}
        Public ReadOnly settings As New WMPLib.WMPSettings
        Public ReadOnly Ctlcontrols As WMPLib.WMPControls
        Public ReadOnly Property currentMedia As New WMPLib.WMPMedia
        Public Property playState As WMPLib.WMPPlayState = WMPLib.WMPPlayState.wmppsUndefined
        ''' <summary>
        ''' uiMode and Ctlenabled are stored but never used here, so no player controls are ever
        ''' drawn and the control does not react to either value; in the real control uiMode picks
        ''' which controls show and Ctlenabled turns them off.
        ''' </summary>
        Public Property uiMode As String = "full"
        Public Property Ctlenabled As Boolean = True
        Public Property stretchToFit As Boolean

        Public Event PlayStateChange As _WMPOCXEvents_PlayStateChangeEventHandler

        Public Sub New()
            Ctlcontrols = New WMPLib.WMPControls(Me)
            BackColor = Color.Black
            ForeColor = Color.White
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            AddHandler mTimer.Tick, AddressOf PlayTimeOver
        End Sub

        ''' <summary>Setting URL takes the file as the media and starts it, as auto-start does.</summary>
        Public Property URL As String
            Get
                Return mURL
            End Get
            Set(ByVal value As String)
                mURL = If(value, "")
                Dim old As Image = currentMedia.Picture
                currentMedia.Picture = ReadPicture(mURL)
                If old IsNot Nothing Then old.Dispose()
                Invalidate()
                If mURL.Length > 0 Then Play() Else StopPlaying()
            End Set
        End Property

        Friend Sub Play()
            mTimer.Stop()
            SetState(WMPLib.WMPPlayState.wmppsPlaying)
            mTimer.Start()
        End Sub

        Friend Sub StopPlaying()
            mTimer.Stop()
            SetState(WMPLib.WMPPlayState.wmppsStopped)
        End Sub

        Private Sub PlayTimeOver(ByVal sender As Object, ByVal e As EventArgs)
            If settings.LoopMode Then
                Play()
            Else
                mTimer.Stop()
                SetState(WMPLib.WMPPlayState.wmppsMediaEnded)
            End If
        End Sub

        Private Sub SetState(ByVal newState As WMPLib.WMPPlayState)
            playState = newState
            RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent(newState))
        End Sub

        ' The file is read through managed IO, so a path written with "\" works under MONO_IOMAP.
        Private Shared Function ReadPicture(ByVal fileName As String) As Image
            Try
                Using ms As New MemoryStream(File.ReadAllBytes(fileName))
                    Using img As Image = Image.FromStream(ms)
                        Return New Bitmap(img)
                    End Using
                End Using
            Catch
                Return Nothing
            End Try
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim pic As Image = currentMedia.Picture
            If pic IsNot Nothing Then
                Dim r As Rectangle = ClientRectangle
                If stretchToFit Then
                    Dim scale As Double = Math.Min(r.Width / pic.Width, r.Height / pic.Height)
                    Dim w As Integer = CInt(pic.Width * scale), h As Integer = CInt(pic.Height * scale)
                    r = New Rectangle((r.Width - w) \ 2, (r.Height - h) \ 2, w, h)
                Else
                    r = New Rectangle((r.Width - pic.Width) \ 2, (r.Height - pic.Height) \ 2, pic.Width, pic.Height)
                End If
                e.Graphics.DrawImage(pic, r)
            ElseIf mURL.Length > 0 Then
                TextRenderer.DrawText(e.Graphics, Path.GetFileName(mURL.Replace("\"c, "/"c)), Font, ClientRectangle, ForeColor,
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                mTimer.Dispose()
                If currentMedia.Picture IsNot Nothing Then currentMedia.Picture.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
