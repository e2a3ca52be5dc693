' Edit Settings File and View Input Folder shell NOTEPAD and EXPLORER; the stand-ins in stubs/host
' print what they were asked to open. Wrappers put first on PATH collect those lines in a file.
Public Class HostTests
    ''' <summary>
    ''' Writes a shell wrapper named after the program into a bin folder under the test folder; it
    ''' runs the matching program from stubs/host with the same arguments and appends its output to
    ''' program.out. The bin folder is put first on PATH so the sign's shell call finds the wrapper,
    ''' and PATH is restored even when the wait fails. The output file is deleted after reading, so
    ''' the next call starts empty.
    ''' </summary>
    Private Shared Function Shelled(ByVal program As String, ByVal action As Action) As String
        Dim wrappers = Path.Combine(Sign.FullDir, "bin")
        Dim outFile = Path.Combine(Sign.FullDir, program & ".out")
        ' Four levels up from the test binaries to the folder that holds stubs.
        Dim stub = Path.GetFullPath(Path.Combine(My.Application.Info.DirectoryPath, "../../../../stubs/host", program))
        Directory.CreateDirectory(wrappers)
        File.WriteAllText(Path.Combine(wrappers, program), "#!/bin/sh" & vbLf & "'" & stub & "' ""$@"" >> '" & outFile & "'" & vbLf)
        ' The wrapper must be executable before the action runs, hence the wait for chmod.
        Process.Start("chmod", "+x " & Path.Combine(wrappers, program)).WaitForExit()
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", wrappers & ":" & oldPath)
        Try
            action()
            ' Waiting for a trailing newline keeps a half-written line from being read.
            Assert.True(Sign.WaitFor(Function() File.Exists(outFile) AndAlso File.ReadAllText(outFile).EndsWith(vbLf), 5000))
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
        Dim text = File.ReadAllText(outFile).TrimEnd()
        File.Delete(outFile)
        Return text
    End Function

    <Fact>
    Sub EditSettingsFileOpensItInNotepad()
        Sign.NewFolder()
        Dim f = Sign.Start("<Panel Type=""KSDataPort""></Panel>")
        Try
            Assert.Equal("NOTEPAD: open " & gSettingsFileName, Shelled("NOTEPAD", Sub() f.tsmiEditFile.PerformClick()))
        Finally
            Sign.Close(f)
        End Try
    End Sub

    <Fact>
    Sub ViewInputFolderOpensThePanelUnderTheMouse()
        Sign.NewFolder()
        Sign.WritePicture("x.png", 4, 4)
        ' Three panels side by side, each 33 wide, at Left 0, 33 and 66.
        Dim viewer = Function(left As Integer, inputFile As String) "<Panel Type=""ImageViewer""><Position><Left>" & left &
                                 "</Left><Width>33</Width></Position><ImageViewer><InputFile>" & Sign.Dir & inputFile & "</InputFile></ImageViewer></Panel>"
        ' the window stands away from the screen's corner, so screen and window points differ
        Dim f = Sign.Start(viewer(0, "x.png") & viewer(33, "*.png") & viewer(66, "gone.png"), window:=
                           "<Position><Left units=""pixels"">300</Left><Top units=""pixels"">50</Top><Width units=""pixels"">600</Width><Height units=""pixels"">400</Height></Position>")
        Try
            Dim folder = gProgDir & Sign.Dir
            Dim viewFolderOf = Function(panelNum As Integer)
                                   Dim r = gPanels(panelNum).Bounds
                                   ' The cursor goes to the panel's centre, turned into screen
                                   ' coordinates, because the menu acts on the panel under the
                                   ' mouse.
                                   Cursor.Position = f.PointToScreen(New Point(r.Left + r.Width \ 2, r.Top + r.Height \ 2))
                                   Return Shelled("EXPLORER", Sub()
                                                                  f.cmsMain.Show(f, Point.Empty)
                                                                  f.tsmiInputFolder.PerformClick()
                                                                  f.cmsMain.Close()
                                                              End Sub)
                               End Function
            ' A single existing file opens its folder with the file selected. A wildcard, or a
            ' file that does not exist, opens only the folder.
            Assert.Equal("EXPLORER: open folder " & folder & " and select x.png", viewFolderOf(1))
            Assert.Equal("EXPLORER: open folder " & folder, viewFolderOf(2))
            Assert.Equal("EXPLORER: open folder " & folder, viewFolderOf(3))
        Finally
            Sign.Close(f)
        End Try
    End Sub
End Class
