''' <summary>
''' Checks where things are placed and sized. Place runs SetElementSize on a throwaway Panel and
''' returns the bounds it got; Point builds a relative value, in percent unless pixels are asked
''' for. The further tests check a full sign resized with a margin and a program-drawn border, list
''' box row counts, and HTML panels with their refresh timer.
''' </summary>
Public Class LayoutTests
    Private Shared Function Point(ByVal value As Double, Optional ByVal units As enUnits = enUnits.Percentage) As udtRelPoint
        Return New udtRelPoint With {.Value = value, .Units = units}
    End Function

    Private Shared Function Place(ByVal offX As Integer, ByVal offY As Integer, ByVal width As Integer, ByVal height As Integer,
                                  ByVal pos As udtPosition, Optional ByVal margins As udtMargins = Nothing) As Rectangle
        Using c As New Panel
            SetElementSize(offX, offY, width, height, pos, margins, c, 0)
            Return c.Bounds
        End Using
    End Function

    <Fact>
    Sub SetElementSizeRules()
        ' 33.3 % of 1366 is 454.878: rounded half up to 455
        Dim third = New udtPosition With {.Left = Point(0), .Top = Point(0), .Width = Point(33.3), .Height = Point(50)}
        ' Height: 50 % of 400 is 200.
        Assert.Equal(New Rectangle(0, 0, 455, 200), Place(0, 0, 1366, 400, third))
        ' 99.9 % of 1000 ends one pixel short of the edge: widened by that pixel
        Dim almost = New udtPosition With {.Left = Point(0), .Top = Point(0), .Width = Point(99.9), .Height = Point(100)}
        Assert.Equal(1000, Place(0, 0, 1000, 400, almost).Width)
        ' pixels, with pixel and percent margins, inside an area at 5,0
        Dim pixels = New udtPosition With {.Left = Point(10, enUnits.Pixels), .Top = Point(50), .Width = Point(200, enUnits.Pixels), .Height = Point(100, enUnits.Pixels)}
        Dim margins = New udtMargins With {.Left = Point(3, enUnits.Pixels), .Right = Point(4, enUnits.Pixels), .Top = Point(1), .Bottom = Point(0)}
        ' Worked: Left is 5 + 10 + 3 = 18. Top is 50 % of 400 = 200, plus a 1 % margin of 4,
        ' giving 204. Width is 200 less the 3 and 4 pixel margins, giving 193. Height is 100 less
        ' the top margin of 4, giving 96.
        Assert.Equal(New Rectangle(18, 204, 193, 96), Place(5, 0, 1000, 400, pixels, margins))
    End Sub

    <Fact>
    Sub ResizeRelaysPanelsAndDataElementsInsideADrawnBorder()
        Sign.NewFolder()
        Dim f = Sign.Start("<Panel Type=""KSDataPort""><Margin><All units=""pixels"">7</All><Top>2</Top></Margin>" &
                           "<BorderColor>Red</BorderColor><BorderWidth>3</BorderWidth><KSDataPort><DisplayElements>" &
                           "<Element Type=""Label"" FieldSection=""System"" FieldName=""Time""><Position><Left>0</Left><Top>0</Top><Width>100</Width><Height>50</Height></Position></Element>" &
                           "</DisplayElements></KSDataPort></Panel>")
        Try
            ' The starting size is checked first, then 600 by 400.
            For Each size In {f.ClientSize, New Size(600, 400)}
                f.ClientSize = size
                Sign.Pump(100)
                Dim panel = gPanels(1), label = panel.Controls(0)
                ' margins: all 7 pixels, then the top 2 %
                Assert.Equal(New Rectangle(7, size.Height * 2 \ 100, size.Width - 14, size.Height - 7 - size.Height * 2 \ 100), panel.Bounds)
                ' the element stays inside the 3-pixel border the program draws
                Assert.Equal(New Point(3, 3), label.Location)
                ' The label's right edge must stay within the 3-pixel border on the right.
                Assert.InRange(label.Right, panel.Width - 6, panel.Width - 3)
                ' At 600 by 400 the panel is 400 - 7 - 8 = 385 high. The inside is 379, and half
                ' of that, 189.5, rounds up to 190, which equals (385 - 5) \ 2.
                Assert.Equal((panel.Height - 5) \ 2, label.Height) ' 50 % of the inside, rounded half up
            Next
        Finally
            Sign.Close(f)
        End Try
    End Sub

    <Fact>
    Sub ListBoxRowsFromNumRowsAndRowHeight()
        Using list As New KSListBox With {.Size = New Size(100, 140)}
            list.NumRows = 3
            ' 140 over 3 rows: two rows of 46, and the last takes the remaining 48.
            Assert.Equal({46, 46, 48}, list.Controls.Cast(Of Control).Select(Function(c) c.Height).ToArray())
            ' Per the assertions, "*2" makes a row 1.33 × 2 font heights and "3" makes it 3 font
            ' heights. NumRows = 0 asks for as many rows as the height holds.
            list.RowHeightStr = "*2"
            list.NumRows = 0
            Assert.Equal(140 \ CInt(list.Font.Height * 1.33 * 2), list.NumRows)
            list.RowHeightStr = "3"
            list.NumRows = 0
            Assert.Equal(140 \ CInt(list.Font.Height * 3), list.NumRows)
            ' There is one child control per row.
            Assert.Equal(list.NumRows, list.Controls.Count)
        End Using
    End Sub

    <Fact>
    Sub HtmlPanelHoldsABrowserOnItsPageAndRefreshes()
        Sign.NewFolder()
        Dim f = Sign.Start("<Panel Type=""HTML""><HTML><InputFile>page.html</InputFile><UpdateInterval>0.2</UpdateInterval></HTML></Panel>" &
                           "<Panel Type=""HTML""><HTML><InputFile>file:///srv/page.html</InputFile></HTML></Panel>")
        Try
            Assert.IsType(Of WebBrowser)(gPanels(1).Controls(0))
            ' A relative InputFile is joined to gProgDir, while a file: URL passes through
            ' unchanged.
            Assert.Equal(gProgDir & "page.html", GetURL(gPanelSettings(1).InputFile))
            Assert.Equal("file:///srv/page.html", GetURL(gPanelSettings(2).InputFile))
            Dim started = gPanelSettings(1).LastUpdate
            Assert.True(Sign.WaitFor(Function() gPanelSettings(1).LastUpdate > started, 3000))
            Assert.True(f.tmrFileChanges.Enabled)
            ' 0.2 s is 200 ms; half of that is 100, less 3 gives 97.
            Assert.Equal(97, f.tmrFileChanges.Interval) ' half the fastest panel's 0.2 s, less 3 ms
        Finally
            Sign.Close(f)
        End Try
    End Sub
End Class
