Imports AxWMPLib

''' <summary>
''' Starts the sign from written settings and checks panel layout, media playback and the trial
''' notice.
''' </summary>
Public Class StartTests
    <Fact>
    Sub StartShowsThePanelsOfTheSettingsFile()
        Sign.NewFolder()
        ' Position values are percentages of the client area: panel 2 starts at half the width and
        ' panel 3 at half the height.
        Dim f = Sign.Start(
            "<Panel Type=""ImageViewer""><Position><Width>50</Width><Height>50</Height></Position><ImageViewer><InputFile>x.png</InputFile></ImageViewer></Panel>" &
            "<Panel Type=""KSDataPort""><Position><Left>50</Left><Width>50</Width></Position><KSDataPort><DisplayElements>" &
            "<Element Type=""Label"" FieldSection=""System"" FieldName=""Time"" Text=""HH:mm""/></DisplayElements></KSDataPort></Panel>" &
            "<Panel Type=""MediaPlayer""><Position><Top>50</Top><Width>50</Width><Height>50</Height></Position><MediaPlayer><InputFile>m.txt</InputFile></MediaPlayer></Panel>")
        Try
            Dim w = f.ClientSize.Width, h = f.ClientSize.Height
            Assert.Same(f, gFrmMain)
            Assert.Equal(3, gNumPanels)
            Assert.Equal({"ImageViewer", "KSDataPort", "MediaPlayer"}, {gPanelSettings(1).Type, gPanelSettings(2).Type, gPanelSettings(3).Type})
            ' ImageViewer and MediaPlayer panels wrap their control in one more container, while
            ' the KSDataPort label sits directly in the panel.
            Assert.IsType(Of PictureBox)(gPanels(1).Controls(0).Controls(0))
            Assert.IsType(Of Label)(gPanels(2).Controls(0))
            Assert.IsType(Of AxWindowsMediaPlayer)(gPanels(3).Controls(0).Controls(0))
            ' 1 % margins on every side of each panel's share of the client area
            Assert.Equal(New Point(w \ 100, h \ 100), gPanels(1).Location)
            ' Example: with a client width of 784, the left edge is 392 plus a 7-pixel margin,
            ' which is 399.
            Assert.Equal(Fix(w * 0.5) + w \ 100, gPanels(2).Left)
            Assert.Equal(Fix(h * 0.5) + h \ 100, gPanels(3).Top)
            For i = 1 To 3
                Assert.True(gPanels(i).Visible)
            Next
            Assert.True(gTrial)
        Finally
            Sign.Close(f)
        End Try
    End Sub

    <Fact>
    Sub MediaPlayerPlaylistMovesToTheNextFileWhenOneEnds()
        Sign.NewFolder()
        Sign.WriteFile("clip1.txt", "1")
        Sign.WriteFile("clip2.txt", "2")
        ' The ? wildcard matches both clip files; the order isn't asserted, so either may play
        ' first.
        Dim f = Sign.Start("<Panel Type=""MediaPlayer""><MediaPlayer><InputFile>" & Sign.Dir & "clip?.txt</InputFile></MediaPlayer></Panel>")
        Try
            Dim player = CType(gPanels(1).Controls(0).Controls(0), AxWindowsMediaPlayer)
            Dim first As String = player.URL
            Assert.Matches("clip[12]\.txt$", first)
            ' A change of URL within five seconds shows the player moved on to the other file.
            Assert.True(Sign.WaitFor(Function() player.URL <> first, 5000))
            Assert.Matches("clip[12]\.txt$", player.URL)
        Finally
            Sign.Close(f)
        End Try
    End Sub

    <Fact>
    Sub TrialNoticeShowsInTheMiddleOfTheWindow()
        Sign.NewFolder()
        Dim f = Sign.Start("<Panel Type=""KSDataPort""></Panel>")
        Try
            ' The notice appears some time after startup, so the test polls instead of checking
            ' once.
            Assert.True(Sign.WaitFor(Function() gFrmTrialMessage IsNot Nothing AndAlso gFrmTrialMessage.Visible, 4000))
            Dim area = f.RectangleToScreen(f.ClientRectangle), notice = gFrmTrialMessage.Bounds
            Assert.True(area.Contains(notice) AndAlso notice.Width < area.Width AndAlso notice.Height < area.Height)
            ' Allows one pixel for integer halving. Example: an area at 0 with width 801 has its
            ' centre at 400, and a notice at 300 with width 201 also has its centre at 400.
            Assert.InRange(notice.Left + notice.Width \ 2 - (area.Left + area.Width \ 2), -1, 1)
            Assert.Same(f, gFrmTrialMessage.Owner)
            Assert.True(f.Focused, "the sign keeps the keys for Escape and Alt+Enter")
        Finally
            Sign.Close(f)
        End Try
    End Sub
End Class
