''' <summary>
''' Checks ImageViewer panels. The ImageViewer helper builds a panel on a file or wildcard in the
''' test folder, rereading every second. Shown reads the picture being displayed. Pictures are
''' written with Sign.WritePicture, and the tests wait for Shown to change, or check the border and
''' background directly.
''' </summary>
Public Class PictureTests
    Private Shared Function ImageViewer(ByVal inputFile As String, Optional ByVal extra As String = "") As String
        Return "<Panel Type=""ImageViewer""><ImageViewer><InputFile>" & Sign.Dir & inputFile &
            "</InputFile><UpdateInterval>1</UpdateInterval></ImageViewer>" & extra & "</Panel>"
    End Function

    Private Shared Function Shown() As Image
        ' The picture sits as the BackgroundImage of the first child inside the panel's first
        ' control.
        Return gPanels(1).Controls(0).Controls(0).BackgroundImage
    End Function

    <Fact>
    Sub ImageViewerRotatesThePicturesOfAWildcard()
        Sign.NewFolder()
        Sign.WritePicture("a.png", 10, 10)
        Sign.WritePicture("b.png", 20, 20)
        Dim f = Sign.Start(ImageViewer("*.png"))
        Try
            Assert.NotNull(Shown())
            ' The two pictures differ only in width (10 and 20), which tells them apart.
            Dim first As Integer = Shown().Width
            Assert.True(Sign.WaitFor(Function() Shown() IsNot Nothing AndAlso Shown().Width <> first, 4000))
        Finally
            Sign.Close(f)
        End Try
    End Sub

    <Fact>
    Sub ImageViewerReloadsItsOnePictureWhenItIsEdited()
        Sign.NewFolder()
        Sign.WritePicture("x.png", 10, 10)
        Dim f = Sign.Start(ImageViewer("x.png"))
        Try
            Assert.Equal(10, Shown().Width)
            Sign.WritePicture("x.png", 30, 30)
            ' Same name, new size: a width of 30 proves the edited file was reloaded.
            Assert.True(Sign.WaitFor(Function() Shown().Width = 30, 4000))
        Finally
            Sign.Close(f)
        End Try
    End Sub

    <Fact>
    Sub ProgramDrawnBorderIsPaintedAndBackgroundImageShows()
        Sign.NewFolder()
        Sign.WritePicture("bg.png", 8, 8)
        Dim f = Sign.Start(ImageViewer("none.png", "<BackgroundImage><FileName>" & Sign.Dir & "bg.png</FileName></BackgroundImage>" &
                                       "<BorderColor>Yellow</BorderColor><BorderWidth>4</BorderWidth>"))
        Try
            Dim panel = gPanels(1)
            ' The border is painted by the program, not by the control's BorderStyle.
            Assert.Equal(BorderStyle.None, panel.BorderStyle)
            Assert.Equal(8, panel.BackgroundImage.Width)
            ' It is painted here so the screen copy below holds it. CopyFromScreen reads real
            ' screen pixels, so the panel must be on screen and uncovered. Pixel (3,3) lies inside
            ' the 4-pixel border.
            Functions.PaintBorder(panel, Color.Yellow, 4)
            Using shot As New Bitmap(4, 4)
                Using g = Graphics.FromImage(shot)
                    g.CopyFromScreen(panel.PointToScreen(Point.Empty), Point.Empty, shot.Size)
                End Using
                Assert.Equal(Color.Yellow.ToArgb(), shot.GetPixel(3, 3).ToArgb())
            End Using
        Finally
            Sign.Close(f)
        End Try
    End Sub

    <Fact>
    Sub MakeFullPathRules()
        ' Per these cases: a relative path joins the base, and a name without an extension becomes
        ' a folder ending in "\". A "/" path is kept as it is. A leading "\" takes the base's
        ' drive, and a drive path is kept.
        Assert.Equal("C:\P\img\a.png", MakeFullPath("C:\P\", "img\a.png"))
        Assert.Equal("C:\P\img\", MakeFullPath("C:\P\", "img"))
        Assert.Equal("/srv/a.png", MakeFullPath("C:\P\", "/srv/a.png"))
        Assert.Equal("C:\x\a.png", MakeFullPath("C:\P\", "\x\a.png"))
        Assert.Equal("D:\a.png", MakeFullPath("C:\P\", "D:\a.png"))
    End Sub
End Class
