Imports System.Collections.ObjectModel
Imports Microsoft.VisualBasic.ApplicationServices

Public Class WindowTests
    ''' <summary>
    ''' Joins the names of every checked size item, so two checked items give "a,b" and fail the
    ''' single-name comparison.
    ''' </summary>
    Private Shared Function Checked(ByVal f As FrmMain) As String
        Return String.Join(",", From item In {f.tsmiSizeMinimized, f.tsmiSizeNormal, f.tsmiSizeNoBorders, f.tsmiSizeMaximized, f.tsmiSizeFullScreen}
                                Where item.Checked Select item.Name)
    End Function

    Private Shared Sub KeyDown(ByVal f As FrmMain, ByVal keys As Keys)
        ' Calls the protected OnKeyDown through reflection, so FrmMain handles the keys as it
        ' would a real key press.
        Sign.Raise(f, "OnKeyDown", New KeyEventArgs(keys))
    End Sub

    <Fact>
    Sub SizeMenuAndKeysSetTheWindowState()
        ' The form is not shown: under Mono a shown window's state is the window manager's to report.
        Dim f As New FrmMain
        Try
            ' The border is skipped for Minimized, which is why that case passes Nothing.
            Dim expect = Sub(item As ToolStripMenuItem, state As FormWindowState, border As FormBorderStyle)
                             Assert.Equal(state, f.WindowState)
                             If state <> FormWindowState.Minimized Then Assert.Equal(border, f.FormBorderStyle)
                             Assert.Equal(item.Name, Checked(f))
                         End Sub
            f.tsmiSizeNoBorders.PerformClick()
            expect(f.tsmiSizeNoBorders, FormWindowState.Normal, FormBorderStyle.None)
            f.tsmiSizeMaximized.PerformClick()
            expect(f.tsmiSizeMaximized, FormWindowState.Maximized, FormBorderStyle.Sizable)
            f.tsmiSizeFullScreen.PerformClick()
            expect(f.tsmiSizeFullScreen, FormWindowState.Maximized, FormBorderStyle.None)
            f.tsmiSizeNormal.PerformClick()
            expect(f.tsmiSizeNormal, FormWindowState.Normal, FormBorderStyle.Sizable)
            f.tsmiSizeMinimized.PerformClick()
            expect(f.tsmiSizeMinimized, FormWindowState.Minimized, Nothing)
            ' Returns to a bordered Normal window, so the key sequence that follows starts from a
            ' known state.
            f.SetWindowState("Normal")

            ' Alt+Enter switches between Normal and full screen; Ctrl+Alt+Enter toggles only the
            ' border, so it swaps Maximized and full screen, or Normal and NoBorders.
            KeyDown(f, Keys.Alt Or Keys.Enter)
            expect(f.tsmiSizeFullScreen, FormWindowState.Maximized, FormBorderStyle.None)
            KeyDown(f, Keys.Control Or Keys.Alt Or Keys.Enter) ' border back, size kept
            expect(f.tsmiSizeMaximized, FormWindowState.Maximized, FormBorderStyle.Sizable)
            KeyDown(f, Keys.Control Or Keys.Alt Or Keys.Enter)
            expect(f.tsmiSizeFullScreen, FormWindowState.Maximized, FormBorderStyle.None)
            KeyDown(f, Keys.Alt Or Keys.Enter)
            expect(f.tsmiSizeNormal, FormWindowState.Normal, FormBorderStyle.Sizable)
            KeyDown(f, Keys.Control Or Keys.Alt Or Keys.Enter)
            expect(f.tsmiSizeNoBorders, FormWindowState.Normal, FormBorderStyle.None)

            ' An unknown state name leaves the state the keys last set.
            f.SetWindowState("Sideways")
            expect(f.tsmiSizeNoBorders, FormWindowState.Normal, FormBorderStyle.None)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Sub ProgramWindowSettingsApplyToTheForm()
        Sign.NewFolder()
        ' No panels are given; only the ProgramWindow part of the settings is under test.
        Dim f = Sign.Start("", , , "<State>NoBorders</State><BackColor>RGB(1,2,3)</BackColor><Title>Lobby</Title>" &
                           "<Position><Left units=""pixels"">10</Left><Top units=""pixels"">20</Top><Width units=""pixels"">700</Width><Height units=""pixels"">500</Height></Position>")
        Try
            Assert.Equal(FormBorderStyle.None, f.FormBorderStyle)
            Assert.Equal(Color.FromArgb(1, 2, 3).ToArgb(), f.BackColor.ToArgb())
            Assert.Equal("Lobby", f.Text)
            ' placed at 10,20 and 700 x 500; dropping the border then keeps the client area
            Assert.Equal(New Point(10, 20), f.Location)
            ' A throwaway form sized 700 x 500 gives this platform's client size for a bordered
            ' window of that size, so no border widths are written into the test.
            Using sizable As New Form With {.Size = New Size(700, 500)}
                Assert.Equal(sizable.ClientSize, f.ClientSize)
            End Using
            Assert.Equal(Color.Red.ToArgb(), KPCColor("255").ToArgb()) ' an OLE number holds red in its low byte
            Assert.Equal(Color.Blue, KPCColor("Blue"))
        Finally
            Sign.Close(f)
        End Try
    End Sub

    ''' <summary>Sets the arguments as the program receives them, and gCommandLine as Startup stores it.</summary>
    Private Shared Sub SetCommandLine(ByVal commandLine As String, ParamArray ByVal args() As String)
        ' ConsoleApplicationBase keeps the arguments in this non-public property; setting it
        ' through reflection lets InitGlobalVars read args as the program's own arguments.
        GetType(ConsoleApplicationBase).GetProperty("InternalCommandLine", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            SetValue(Global.DigitalSignController.My.MyProject.Application, New ReadOnlyCollection(Of String)(args))
        gCommandLine = commandLine
    End Sub

    <Fact>
    Sub CommandLineChoosesTheSettingsFile()
        Sign.NewFolder()
        Dim d = Sign.Dir
        Try
            ' A bare path is taken as the settings file and made full against gProgDir.
            SetCommandLine(d & "plain.xml", d & "plain.xml")
            InitGlobalVars()
            Assert.Equal(gProgDir & d & "plain.xml", gSettingsFileName)
            SetCommandLine("SettingsFile=" & d & "s.xml", "SettingsFile=" & d & "s.xml")
            InitGlobalVars()
            Assert.Equal(gProgDir & d & "s.xml", gSettingsFileName)
            ' The raw line quotes a name with a space, and the parsed arguments carry it already
            ' joined; the /D switch and its file don't count as the settings file.
            SetCommandLine("/D data.txt SettingsFile=""" & d & "My Sign.xml""", "/D", "data.txt", "SettingsFile=" & d & "My Sign.xml")
            InitGlobalVars()
            Assert.Equal(gProgDir & d & "My Sign.xml", gSettingsFileName)
            ' A bare path after other switches is still picked up, while Mode=x is passed over.
            SetCommandLine("/D data.txt Mode=x " & d & "b.xml", "/D", "data.txt", "Mode=x", d & "b.xml")
            InitGlobalVars()
            Assert.Equal(gProgDir & d & "b.xml", gSettingsFileName)
        Finally
            ' Clears the arguments and gCommandLine, so later tests don't start with this test's
            ' settings file.
            SetCommandLine("")
        End Try
    End Sub

    <Fact>
    Sub CommandLineDataPortFileReplacesOnlyANamedDefault()
        Dim dataPortPanel = "<Panel Type=""KSDataPort""><KSDataPort><UpdateInterval>1</UpdateInterval></KSDataPort></Panel>"
        Dim named = "<DefaultKSDataportFile>default.txt</DefaultKSDataportFile>"
        ' switch, settings, expected InputFile (a switch's file is made full against the program folder)
        For Each run In {({"", named, "default.txt"}), ({"KSDataportFile=k.txt", named, "*k.txt"}),
                         ({"/D d.txt", named, "*d.txt"}), ({"/D d.txt", "", ""})}
            Sign.NewFolder()
            ' run(0) goes on the command line, and run(1) is inserted into the settings before
            ' ProgramWindow.
            Dim f = Sign.Start(dataPortPanel, run(0), run(1))
            Try
                ' A "*" stands for gProgDir, so "*k.txt" expects gProgDir & "k.txt"; in the last
                ' row, /D with no named default leaves InputFile empty.
                Assert.Equal(run(2).Replace("*", gProgDir), gPanelSettings(1).InputFile)
            Finally
                Sign.Close(f)
            End Try
        Next
    End Sub
End Class
