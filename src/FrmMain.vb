Imports System.ComponentModel
Imports System.Drawing.Text
Imports WMPLib
Imports AxWMPLib

''' <summary>
''' Main sign window. Panels live in 1-based arrays gPanels and gPanelSettings with gNumPanels
''' entries; element 0 is never used as a panel.
''' </summary>
Public Class FrmMain
    ''' <summary>
    ''' Last state shown in the Size menu. It holds a FormWindowState value, or a FormWindowStateEx
    ''' value when the form has no border.
    ''' </summary>
    Private miWindowState As Integer
    Private msInputFileName As String
    Private msInputFolderName As String

    ''' <summary>
    ''' Extra states for borderless windows. FullScreen is -2, the negation of Maximized (2), which
    ''' is how UpdateWindowState derives it. NoBorders is -99, so it clashes with no FormWindowState
    ''' value.
    ''' </summary>
    Public Enum FormWindowStateEx
        FullScreen = -2
        NoBorders = -99
    End Enum

    Public Sub New()
        InitializeComponent()
        ' Tick is wired here rather than with Handles, so adding Handles to tmrTrialMessage_Tick
        ' would make it run twice per tick.
        AddHandler tmrTrialMessage.Tick, AddressOf tmrTrialMessage_Tick
    End Sub

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Visible = False
        ' Set before InitGlobalVars and CheckLicense so code they call can reach the form through
        ' gFrmMain.
        gFrmMain = Me

        ' -99999 matches no state, so the first UpdateWindowState call always refreshes the menu
        ' checks.
        miWindowState = -99999  'may be unnecessary since initial windowstate is set via settings file and/or command-line arguments

        InitGlobalVars()
        CheckLicense()
    End Sub

    Private Sub FrmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape ends the process at once through End, so no FormClosing or Dispose code runs.
        If e.KeyData = Keys.Escape Then
            End
        ElseIf e.KeyData = (Keys.Enter Or Keys.Alt) Then
            ' Alt+Enter switches between FullScreen and Normal.
            If Me.WindowState = FormWindowState.Maximized Then
                SetWindowState("Normal")
            Else
                SetWindowState("FullScreen")
            End If
        ElseIf e.KeyData = (Keys.Enter Or Keys.Control Or Keys.Alt) Then
            ' Ctrl+Alt+Enter toggles the border while keeping the size. A non-negative
            ' miWindowState means the window has a border, because FullScreen and NoBorders are
            ' negative.
            If miWindowState >= 0 Then
                If Me.WindowState = FormWindowState.Maximized Then
                    SetWindowState("FullScreen")
                Else
                    SetWindowState("NoBorders")
                End If
            Else
                If Me.WindowState = FormWindowState.Maximized Then
                    SetWindowState("Maximized")
                Else
                    SetWindowState("Normal")
                End If
            End If
        End If
    End Sub
    Private Sub FrmMain_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' KeyPreview is on, so marking every key press handled keeps typed characters from
        ' reaching the panels' controls.
        e.Handled = True
    End Sub
    Private Sub FrmMain_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
        ' Keeps the Size menu checks in step when the size changes through the window frame rather
        ' than the menu.
        UpdateWindowState()
    End Sub
    Private Sub FrmMain_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'resize all panels
        Dim Index As Integer
        Dim FormWidth As Integer
        Dim FormHeight As Integer

        FormWidth = Me.ClientSize.Width
        FormHeight = Me.ClientSize.Height

        ' Each panel is placed against the whole client area. Pictures and video are refitted only
        ' when visible, data elements always.
        For Index = 1 To gNumPanels
            With gPanels(Index)
                SetElementSize(0, 0, FormWidth, FormHeight, gPanelSettings(Index).Position, gPanelSettings(Index).Margins, gPanels(Index), 0)

                Select Case UCase(gPanelSettings(Index).Type)
                    Case "HTML" 'do nothing to resize html - THIS DOES WORK!
                    Case "IMAGEVIEWER"
                        If .Visible Then SetImageViewerSize(Index)
                    Case "MEDIAPLAYER"
                        If .Visible Then SetMediaPlayerSize(Index)
                    Case "KSDATAPORT"
                        ResizeKSDataPortElements(Index)
                End Select
            End With
        Next Index

    End Sub
    ''' <summary>
    ''' Lays out display elements inside a data panel. Element i must be the control at index i - 1,
    ''' so controls must be added in display-element order.
    ''' </summary>
    Private Sub ResizeKSDataPortElements(ByVal PanelNum As Integer)
        'size ksdataport elements within a panel
        Dim Border As Integer
        ' The painted border is drawn only when the panel has no native border and the settings
        ' ask for one. This is the same test PaintPanel uses, so only then is its width kept clear
        ' on each side. Example: a 400 px panel with a 3 px border leaves 394 px.
        If (gPanels(PanelNum).BorderStyle = BorderStyle.None And gPanelSettings(PanelNum).BorderStyle = enBorderStyle.ThinLine) Then
            Border = gPanelSettings(PanelNum).BorderWidth
        Else
            Border = 0
        End If

        Dim PanelWidth As Integer = gPanels(PanelNum).ClientSize.Width - (2 * Border)
        Dim PanelHeight As Integer = gPanels(PanelNum).ClientSize.Height - (2 * Border)

        Dim FontHeight As Single
        Dim FontStyle As FontStyle
        Dim i As Integer
        Dim KSDSPCtl As Control
        Dim SettingsPtr As Integer

        SettingsPtr = gPanelSettings(PanelNum).SettingsPtr
        ' A panel whose settings pointer is outside the data-port settings array is left
        ' unchanged.
        If SettingsPtr < 1 Or SettingsPtr > gNumKSDataPortPanels Then Exit Sub

        With gKSDataPortSettings(SettingsPtr)
            For i = 1 To .NumDisplayElements
                'get next Control
                KSDSPCtl = gPanels(PanelNum).Controls(i - 1)
                With .DisplayElements(i)
                    FontHeight = CSng(.FontSettings.Size.Value)
                    ' Sizes below 4 are treated as invalid. The size is always applied in pixels,
                    ' not points.
                    If FontHeight < 4 Then
                        FontHeight = 20             'if font settings are invalid, use a font height of 20 pixels (14 points)
                    End If

                    FontStyle = System.Drawing.FontStyle.Regular
                    If .FontSettings.Bold Then FontStyle = FontStyle Or System.Drawing.FontStyle.Bold

                    KSDSPCtl.Font = New Font(.FontSettings.Name, FontHeight, FontStyle, GraphicsUnit.Pixel)

                    SetElementSize(Border, Border, PanelWidth, PanelHeight, .Position, .Margins, KSDSPCtl, 0)
                End With
            Next i
        End With
    End Sub
    ''' <summary>
    ''' Tears down all panels and resets both arrays to a single unused element, so gNumPanels is 0
    ''' afterwards.
    ''' </summary>
    Public Sub RemoveAllPanels()
        Dim Index As Integer
        Dim Panel, tPanel As Panel
        Dim MediaPlayer As AxWindowsMediaPlayer
        Dim ctl As Control

        For Index = 1 To gNumPanels
            With gPanels(Index)
                Panel = gPanels(Index)

                With gPanelSettings(Index)
                    Select Case UCase(.Type)
                        Case "MEDIAPLAYER"
                            tPanel = CType(Panel.Controls(0), Panel)
                            MediaPlayer = CType(tPanel.Controls(0), AxWindowsMediaPlayer)

                            ' This test must stay identical to the one that adds the handler in
                            ' ShowPanels, so the handler is removed exactly when it was added.
                            If .UpdateInterval = 0 And .NumFilenames > 1 Then
                                RemoveHandler MediaPlayer.PlayStateChange, AddressOf MediaPlayer_PlayStateChange
                            End If

                            MediaPlayer.Dispose()
                            MediaPlayer = Nothing
                    End Select
                End With

                'dispose of panel's child controls; a copy is walked, since each Dispose takes one out
                For Each ctl In Panel.Controls.OfType(Of Control)().ToArray()
                    ctl.Dispose()
                Next ctl

                'remove panel's child controls from collection
                Panel.Controls.Clear()
            End With
        Next Index

        For Index = 1 To gNumPanels
            ' Removes the Paint handler added in AddPanel before the panel is disposed.
            RemoveHandler gPanels(Index).Paint, AddressOf PaintPanel
            Controls.Remove(gPanels(Index))
            gPanels(Index).Dispose()
            gPanels(Index) = Nothing
        Next Index

        gNumPanels = 0

        ReDim gPanelSettings(gNumPanels)
        ReDim gPanels(gNumPanels)
    End Sub
    ''' <summary>
    ''' Rebuilds all panels from the current settings and starts their content. The file-change
    ''' timer stays off during the rebuild so UpdatePanels never runs against panels being replaced.
    ''' It is switched on again at the end.
    ''' </summary>
    Private Sub ShowPanels()
        Dim Panel As Panel
        Dim WebBrowser As WebBrowser
        Dim OuterPanel As Panel
        Dim MediaPicture As PictureBox
        Dim MediaFilename As String
        Dim MediaPanel As Panel
        Dim MediaPlayer As AxWindowsMediaPlayer
        Dim sMediaFileName As String
        Dim Index As Integer

        'turn off file change detection
        tmrFileChanges.Enabled = False

        'Remove existing panels and add new ones
        CreatePanels()

        'resize panels
        Application.DoEvents()
        ' DoEvents lets pending layout settle first. OnResize then raises Resize, which sizes
        ' every new panel before content is loaded.
        OnResize(New EventArgs())

        For Index = 1 To gNumPanels
            Panel = gPanels(Index)

            With gPanelSettings(Index)
                Select Case UCase(.Type)
                    Case "HTML"
                        WebBrowser = CType(Panel.Controls(0), WebBrowser)
                        Try
                            ' Browser errors are ignored so one failing page does not stop the
                            ' other panels from starting.
                            WebBrowser.Refresh(WebBrowserRefreshOption.Completely)
                            WebBrowser.ScrollBarsEnabled = False
                            WebBrowser.Refresh(WebBrowserRefreshOption.Completely)
                            WebBrowser.ContextMenu = Nothing
                        Catch
                        End Try
                        Panel.Visible = True
                    Case "IMAGEVIEWER"
                        'get image control defined previously within outerpanel
                        OuterPanel = CType(Panel.Controls(0), Panel)
                        MediaPicture = CType(OuterPanel.Controls(0), PictureBox)

                        'show panel around image
                        Try
                            Panel.Visible = True
                        Catch ex As Exception

                        End Try

                        'load current image file in image control
                        MediaFilename = GetNextFileName(Index)
                        If MediaFilename.Length > 0 Then
                            MediaPicture.BackgroundImage = LoadPicture(MediaFilename)
                        End If
                        'set position and size of image control
                        SetImageViewerSize(Index)
                    Case "MEDIAPLAYER"
                        'show panel around mediaplayer
                        MediaPanel = CType(Panel.Controls(0), Panel)
                        MediaPlayer = CType(MediaPanel.Controls(0), AxWindowsMediaPlayer)

                        'set some Windows MediaPlayer properties
                        Try
                            Panel.Visible = True
                        Catch ex As Exception

                        End Try

                        MediaPlayer.uiMode = "none"     'hide controls (status, position slider, border
                        MediaPlayer.Ctlenabled = False  'don't allow user to change controls
                        MediaPlayer.stretchToFit = True 'stretch image to fill while maintaining aspect ratio

                        'set looping
                        If .UpdateInterval = 0 And .NumFilenames > 1 Then
                            'loop thru list of files so stop at the end and let change detection load next file
                            AddHandler MediaPlayer.PlayStateChange, AddressOf MediaPlayer_PlayStateChange
                            ' With looping off the player reaches MediaEnded after each file, and
                            ' MediaPlayer_PlayStateChange then loads the next one.
                            MediaPlayer.settings.setMode("loop", False)
                        Else
                            'loop continuously
                            MediaPlayer.settings.setMode("loop", True)
                        End If

                        'set sound level if specified
                        If .SettingsPtr > 0 Then
                            With gMediaPlayerSettings(.SettingsPtr)
                                ' Volume -1 means no volume was set. SoundOn is applied after it,
                                ' so SoundOn = 0 mutes even when a volume is given. Values other
                                ' than 0 and 1 leave mute as it is.
                                If .Volume <> -1 Then
                                    'volume setting exists so unmute, i.e. re-enable sound, and set new volume
                                    MediaPlayer.settings.mute = False
                                    MediaPlayer.settings.volume = .Volume
                                End If

                                If .SoundOn = 1 Then
                                    MediaPlayer.settings.mute = False
                                ElseIf .SoundOn = 0 Then
                                    MediaPlayer.settings.mute = True
                                End If
                            End With
                        End If

                        'load and play current media file it Windows MediaPayer
                        sMediaFileName = GetNextFileName(Index)
                        ' An empty name, or a file the player rejects, leaves the player stopped.
                        If sMediaFileName.Length > 0 Then
                            Try
                                MediaPlayer.URL = sMediaFileName
                                SetMediaPlayerSize(Index)
                                MediaPlayer.Ctlcontrols.play()
                            Catch ex As Exception
                                MediaPlayer.Ctlcontrols.stop()
                            End Try
                        Else
                            MediaPlayer.Ctlcontrols.stop()
                        End If

                        MediaPlayer = Nothing
                    Case "KSDATAPORT"
                        'show panel around ksdataport object
                        Panel.Visible = True
                        UpdateKSDataportDisplay(Index, "")
                End Select
            End With
        Next Index

        'turn on file change detection
        tmrFileChanges.Enabled = True
    End Sub
    Private Sub FrmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        'When a form is shown much of it's drawing, including painting the background of panels
        'that are showing, isn't done due to threading until the idle loop is entered. For some
        'reason, setting the panel's visible to true from the OnLoad or OnShown events works but
        'setting it visible from Form.Load, which happens prior to OnShown events, doesn't.
        ReadSettingsFile()
        ShowPanels()

        If gTrial = True Then
            Application.DoEvents()
            gFrmTrialMessage = New FrmTrialMessage
            ' The trial notice is given the form's client area, converted to screen coordinates, and
            ' centres itself in it.
            gFrmTrialMessage.Bounds = Me.RectangleToScreen(Me.ClientRectangle)
            Application.DoEvents()

            'when running the trial version, check for file changes every 500 ms and refresh image each 2000 ms
            tmrTrialMessage.Interval = 2000
            tmrTrialMessage.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread, so it can only re-enter if UpdatePanels pumps
    ''' messages; disabling it first stops that. If UpdatePanels throws, the timer stays off.
    ''' </summary>
    Private Sub tmrFileChanges_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrFileChanges.Tick
        'suspend this timer if one is already running
        tmrFileChanges.Enabled = False

        'update panels
        UpdatePanels()

        'resume this timer
        tmrFileChanges.Enabled = True
    End Sub
    ''' <summary>
    ''' Shows the trial notice over the client area while gTrial is True. The callers only create it,
    ''' so the notice is shown, kept on the window and refreshed here.
    ''' </summary>
    Private Sub tmrTrialMessage_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If gFrmTrialMessage Is Nothing Then gFrmTrialMessage = New FrmTrialMessage
        gFrmTrialMessage.Bounds = Me.RectangleToScreen(Me.ClientRectangle)
        If Not gFrmTrialMessage.Visible Then
            gFrmTrialMessage.Show(Me)
            ' Under Mono the form just shown takes the keyboard; this gives the keys back to the sign.
            Me.Focus()
        End If
        gFrmTrialMessage.Refresh()
    End Sub
    Private Sub tsmiExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiExit.Click
        End
    End Sub
    Private Sub tsmiSizeMinimized_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiSizeMinimized.Click
        SetWindowState("Minimized")
    End Sub
    Private Sub tsmiSizeNoBorders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiSizeNoBorders.Click
        SetWindowState("NoBorders")
    End Sub
    Private Sub tsmiSizeNormal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiSizeNormal.Click
        SetWindowState("Normal")
    End Sub
    Private Sub tsmiSizeMaximized_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiSizeMaximized.Click
        SetWindowState("Maximized")
    End Sub
    Private Sub tsmiSizeFullScreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiSizeFullScreen.Click
        SetWindowState("FullScreen")
    End Sub

    ''' <summary>
    ''' Names are matched case-insensitively. An unknown name changes nothing but still refreshes
    ''' the menu checks. The border is set before WindowState so the new size is computed for the
    ''' new border.
    ''' </summary>
    Public Sub SetWindowState(ByVal NewWindowState As String)
        Select Case NewWindowState.ToUpper
            Case "MINIMIZED"
                Me.WindowState = FormWindowState.Minimized
            Case "NORMAL"
                Me.FormBorderStyle = FormBorderStyle.Sizable
                Me.WindowState = FormWindowState.Normal
            Case "NOBORDERS"
                Me.FormBorderStyle = FormBorderStyle.None
                Me.WindowState = FormWindowState.Normal
            Case "MAXIMIZED"
                Me.FormBorderStyle = FormBorderStyle.Sizable
                Me.WindowState = FormWindowState.Maximized
            Case "FULLSCREEN"
                Me.FormBorderStyle = FormBorderStyle.None
                Me.WindowState = FormWindowState.Maximized
        End Select

        UpdateWindowState()
    End Sub
    ''' <summary>
    ''' Maps the form state to one value and ticks the matching Size item. Example: Maximized (2)
    ''' with no border gives -2, FullScreen. Normal (0) with no border gives NoBorders. Minimized
    ''' stays 1 whatever the border.
    ''' </summary>
    Public Sub UpdateWindowState()
        Dim CurrentWindowState As Integer = CInt(Me.WindowState)

        If CurrentWindowState <> FormWindowState.Minimized Then
            If Me.FormBorderStyle = FormBorderStyle.None Then
                If CurrentWindowState <> FormWindowState.Normal Then
                    CurrentWindowState = -CurrentWindowState
                Else
                    CurrentWindowState = CInt(FormWindowStateEx.NoBorders)
                End If
            End If
        End If

        ' Menu checks are rewritten only when the value changes.
        If miWindowState <> CurrentWindowState Then
            miWindowState = CurrentWindowState

            tsmiSizeFullScreen.Checked = CurrentWindowState = FormWindowStateEx.FullScreen
            tsmiSizeMaximized.Checked = CurrentWindowState = FormWindowState.Maximized
            tsmiSizeNormal.Checked = CurrentWindowState = FormWindowState.Normal
            tsmiSizeNoBorders.Checked = CurrentWindowState = FormWindowStateEx.NoBorders
            tsmiSizeMinimized.Checked = CurrentWindowState = FormWindowState.Minimized
        End If
    End Sub
    Private Sub MediaPlayer_PlayStateChange(ByVal sender As Object, ByVal e As AxWMPLib._WMPOCXEvents_PlayStateChangeEvent)

        'get name of mediaplayer
        Dim PlayerName As String

        ' Only the end of a file matters here. The next file is loaded by tmrLoadNextVideo rather
        ' than inside the player's own event.
        Select Case CType(e.newState, WMPPlayState)
            Case WMPPlayState.wmppsMediaEnded
                Dim MediaPlayer As AxWindowsMediaPlayer = CType(sender, AxWindowsMediaPlayer)
                ' The player's name must convert to its panel number. Tag holds one panel number,
                ' so if a second player ends before the timer ticks, only the later one is
                ' advanced.
                PlayerName = MediaPlayer.Name

                'load next filename into mediaplayer then start playing it
                tmrLoadNextVideo.Tag = KPCInt(PlayerName)
                tmrLoadNextVideo.Enabled = True

                MediaPlayer = Nothing
        End Select
    End Sub
    Private Sub tmrLoadNextVideo_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLoadNextVideo.Tick
        Dim tOBJ As Windows.Forms.Timer
        Dim tPanel As Panel
        Dim MediaPlayer As AxWindowsMediaPlayer
        Dim sMediaFileName As String
        Dim iPanelNum As Integer

        tOBJ = CType(sender, Windows.Forms.Timer)
        ' The timer is one-shot and is disabled before any work, so it fires once per ended file.
        tOBJ.Enabled = False

        iPanelNum = CType(tOBJ.Tag, Integer)

        sMediaFileName = "NotSpecifiedYet"

        If iPanelNum >= 1 And iPanelNum <= gNumPanels Then
            Try
                tPanel = CType(gPanels(iPanelNum).Controls(0), Panel)
                MediaPlayer = CType(tPanel.Controls(0), AxWindowsMediaPlayer)

                sMediaFileName = GetNextFileName(iPanelNum)

                ' When the next file is missing, reassigning the current URL restarts the same
                ' file so the panel keeps playing. Errors here are ignored.
                If FileIO.FileSystem.FileExists(sMediaFileName) Then
                    MediaPlayer.URL = sMediaFileName
                Else
                    MediaPlayer.URL = MediaPlayer.URL
                End If

                SetMediaPlayerSize(iPanelNum)
            Catch
            Finally
                MediaPlayer = Nothing
            End Try
        End If
    End Sub
    Private Sub cmsMain_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsMain.Opening
        ' The folder menu item follows the panel under the mouse when the menu opens.
        SetCurrentInputFile()
        Try
            If msInputFolderName.Length > 0 Then
                cmsMain.Items.Item("tsmiInputFolder").Enabled = True
            Else
                cmsMain.Items.Item("tsmiInputFolder").Enabled = False
            End If
        Catch
        End Try

    End Sub
    ''' <summary>
    ''' The overlay timer is stopped while the licence dialog is open. CheckLicense then decides
    ''' whether the overlay is removed or kept running.
    ''' </summary>
    Private Sub tsmiRegCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiRegCode.Click
        'suspend timers
        tmrTrialMessage.Enabled = False

        'show product reg form
        FrmProdID.ShowDialog()

        'check license to see if user just entered a registration code
        CheckLicense()

        If gTrial = False Then
            'user has registered so close trial message form if it's open
            tmrTrialMessage.Enabled = False

            Application.DoEvents()

            'when running the trial version, check for file changes every 500 ms and refresh image each 2000 ms
            tmrTrialMessage.Interval = 2000

            If gFrmTrialMessage IsNot Nothing Then
                gFrmTrialMessage.Visible = False
                gFrmTrialMessage.Close()
                gFrmTrialMessage = Nothing
            End If
        Else
            'user still does not have a valid license
            If gFrmTrialMessage Is Nothing Then
                gFrmTrialMessage = New FrmTrialMessage
                gFrmTrialMessage.Bounds = Me.RectangleToScreen(Me.ClientRectangle)
                Application.DoEvents()
            End If

            'when running the trial version, check for file changes every 500 ms and refresh image each 2000 ms
            tmrTrialMessage.Interval = 2000
            tmrTrialMessage.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Returns the first panel in index order whose bounds contain the point (in the form's client
    ''' coordinates), edges included, or 0 when none does.
    ''' </summary>
    Private Function GetPanelNum(ByVal targetPoint As Point) As Integer
        Dim X As Double
        Dim Y As Double
        Dim Index As Integer

        X = targetPoint.X
        Y = targetPoint.Y

        GetPanelNum = 0

        For Index = 1 To gNumPanels
            With gPanels(Index)
                If (.Left <= X And .Top <= Y) AndAlso (.Right >= X And .Bottom >= Y) Then
                    GetPanelNum = Index
                    Exit For
                End If
            End With
        Next Index
    End Function
    Private Sub SetCurrentInputFile()
        'update current input filename based on current mouse pos - this is so
        'that the input file folder and filename context menu items open to the
        'correct location when clicked.
        Dim Index As Integer
        Index = GetPanelNum(Me.PointToClient(System.Windows.Forms.Cursor.Position))
        If Index > 0 Then
            msInputFolderName = PathOnly(MakeFullPath(gProgDir, gPanelSettings(Index).InputFile))
            msInputFileName = FileNameOnly(gPanelSettings(Index).InputFile)

            'if last file name in file spec string contains wildcards just show the folder
            If InStr(msInputFileName, "*") <> 0 Or InStr(msInputFileName, "?") <> 0 Then
                ' A wildcard spec or a missing file leaves only the folder, so Explorer opens the
                ' folder instead of selecting a file.
                msInputFileName = ""
            ElseIf KSFileExists(msInputFolderName & msInputFileName) = False Then
                msInputFileName = ""
            End If
        Else
            msInputFolderName = ""
            msInputFileName = ""
        End If
    End Sub
    Private Sub tsmiInputFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiInputFolder.Click
        Dim ShellCmd As String
        If msInputFileName.Length > 0 Then
            'select list item item in explorer
            ShellCmd = "EXPLORER /select,""" & msInputFolderName & msInputFileName & """"
        ElseIf msInputFolderName.Length > 0 Then
            'open explorer and display folder in tree and tile windows
            ShellCmd = "EXPLORER /root," & msInputFolderName
        Else
            'open explorer and display progdir\content folder in tree and tile windows
            ShellCmd = "EXPLORER /root," & gProgDir & "CONTENT\"
        End If

        ' Shell does not wait for Explorer to close. The /select form highlights the file, and its
        ' path is quoted so spaces survive.
        Shell(ShellCmd, AppWinStyle.NormalFocus, False, -1)

    End Sub
    Private Sub tsmiSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSettings.Click
        Dim LoadFilesEnabled As Boolean
        Dim LoadVideoEnabled As Boolean

        'suspend timers
        LoadFilesEnabled = tmrFileChanges.Enabled
        ' Timer states are saved so they can be restored when no new settings file is chosen. When
        ' one is loaded, ShowPanels turns the file timer back on itself.
        LoadVideoEnabled = tmrLoadNextVideo.Enabled
        tmrFileChanges.Enabled = False
        tmrLoadNextVideo.Enabled = False

        tmrTrialMessage.Enabled = False

        Using fsfs As New FrmSettingsFileSelector()
            fsfs.ShowDialog()
        End Using

        If gLoadNewSettingsFile = True Then
            gLoadNewSettingsFile = False
            ReadSettingsFile()
            ShowPanels()
        Else
            tmrFileChanges.Enabled = LoadFilesEnabled
            tmrLoadNextVideo.Enabled = LoadVideoEnabled
        End If

        'resume app if trial version after new file is read in
        If gTrial = True Then
            'when running the trial version, check for file changes every 500 ms and refresh image each 2000 ms
            tmrTrialMessage.Interval = 2000
            tmrTrialMessage.Enabled = True
        End If
    End Sub
    Public Sub AddPanel(ByVal tPanel As Panel)
        Me.Controls.Add(tPanel)
        ' Panels added later are drawn over earlier ones.
        tPanel.BringToFront()

        ' add a paint handler to the panel chromeless border can be painted after controls on form are painted
        AddHandler tPanel.Paint, AddressOf Me.PaintPanel
    End Sub

    Private Sub PaintPanel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        'paint panel border if necessary
        Dim tPanel As Panel
        Dim PanelNum As Integer
        ' The panel's name must hold its panel number from the sixth character on.
        tPanel = CType(sender, Panel)

        'paint panel border
        PanelNum = KPCInt(Mid(tPanel.Name, 6))

        ' Same border test as ResizeKSDataPortElements, so the painted border falls in the space
        ' reserved there.
        If gPanelSettings(PanelNum).BorderStyle = enBorderStyle.ThinLine AndAlso tPanel.BorderStyle = BorderStyle.None Then
            Functions.PaintBorder(tPanel, gPanelSettings(PanelNum).BorderColor, gPanelSettings(PanelNum).BorderWidth)
        End If
    End Sub

    Private Sub tsmiEditFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiEditFile.Click
        EditSettingsFile(gSettingsFileName)
    End Sub
    Private Sub tsmiReloadSettingsFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiReloadSettingsFile.Click
        ' Clears any pending request from the settings selector, since the current file is
        ' reloaded here anyway.
        gLoadNewSettingsFile = False
        ReadSettingsFile()
        ShowPanels()

        'resume app if trial version after new file is read in
        If gTrial = True Then
            'when running the trial version, check for file changes every 500 ms and refresh image each 2000 ms
            tmrTrialMessage.Interval = 2000
            tmrTrialMessage.Enabled = True
        End If
    End Sub
End Class
