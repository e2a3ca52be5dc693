''' <summary>
''' Drives the settings-file selector that the main form's Settings menu item opens, and checks
''' which file becomes current and what panels it builds. StartWithSettingsFiles puts two extra
''' settings files and a screenshot into the program's Settings folder, then starts the sign on a
''' one-panel KSDataPort file. Finish removes those files again, so each test that uses the helper
''' calls Finish in a Finally block. The two helpers share the extra file names through the fields.
''' Dialog steps run inside Sign.WithDialog, and each act there closes the box with OK, a double
''' click, Copy or Cancel.
''' </summary>
Public Class SettingsFileTests
    ''' <summary>
    ''' File names only, not paths, relative to the Settings folder; they are the same strings the
    ''' selector lists.
    ''' </summary>
    Private mOther, mNoDesc As String

    ' Two more settings files in the program's Settings folder, one with a screenshot.
    Private Function StartWithSettingsFiles() As FrmMain
        Sign.NewFolder()
        ' Dir ends in a backslash, so "tx1y2\" becomes "tx1y2" and the files are named
        ' "tx1y2Other.xml" and "tx1y2NoDesc.xml", which are unique to this run.
        Dim id = Sign.Dir.TrimEnd("\"c)
        mOther = id & "Other.xml"
        mNoDesc = id & "NoDesc.xml"
        Dim settingsDir = Path.Combine(My.Application.Info.DirectoryPath, "Settings")
        ' Two HTML panels and a changed description, so the tests can tell this file apart by its
        ' text and by a panel count of 2.
        File.WriteAllText(Path.Combine(settingsDir, mOther), Sign.Settings("<Panel Type=""HTML""/><Panel Type=""HTML""/>").Replace("<Description>test</Description>", "<Description>The other sign</Description>"))
        ' Has no Description element, so the selector falls back to its placeholder text.
        File.WriteAllText(Path.Combine(settingsDir, mNoDesc), "<DigitalSignControllerSettings><Panels/></DigitalSignControllerSettings>")
        Directory.CreateDirectory(Path.Combine(settingsDir, "ScreenShots"))
        Using b As New Bitmap(7, 5)
            ' The screenshot takes the settings file's name with .png; the width of 7 is what the
            ' dialog's picture is checked against.
            b.Save(Path.Combine(settingsDir, "ScreenShots", id & "Other.png"), Imaging.ImageFormat.Png)
        End Using
        ' The running sign has one KSDataPort panel, so a panel count of 1 afterwards means the
        ' chosen file was not loaded.
        Return Sign.Start("<Panel Type=""KSDataPort""></Panel>")
    End Function

    Private Sub Finish(ByVal f As FrmMain)
        Sign.Close(f)
        Dim settingsDir = Path.Combine(My.Application.Info.DirectoryPath, "Settings")
        File.Delete(Path.Combine(settingsDir, mOther))
        File.Delete(Path.Combine(settingsDir, mNoDesc))
        ' Only this run's picture is deleted; the ScreenShots folder stays.
        File.Delete(Path.Combine(settingsDir, "ScreenShots", mOther.Replace(".xml", ".png")))
    End Sub

    Private Shared Sub Choose(ByVal dlg As FrmSettingsFileSelector, ByVal name As String)
        ' IndexOf returns -1 for an unlisted name, which clears the selection instead of failing
        ' here.
        dlg.lbFileNames.SelectedIndex = dlg.lbFileNames.Items.IndexOf(name)
    End Sub

    <Fact>
    Sub SelectorListsDescribesAndLoadsTheChosenFile()
        Dim f = StartWithSettingsFiles()
        Try
            Sign.WithDialog(Of FrmSettingsFileSelector)(
                Sub() f.tsmiSettings.PerformClick(),
                Sub(dlg)
                    Dim items = dlg.lbFileNames.Items.Cast(Of String)().ToList()
                    Assert.Contains("DigitalSignControllerSettings.xml", items)
                    Assert.Contains(mOther, items)
                    ' Choosing one file and then another checks that the description and
                    ' screenshot follow each change of selection.
                    Choose(dlg, mNoDesc)
                    Assert.Equal("(No Description in File)", dlg.rtbDescription.Text)
                    Choose(dlg, mOther)
                    Assert.Equal("The other sign", dlg.rtbDescription.Text)
                    Assert.Equal(7, dlg.pbScreenShot.Image.Width)
                    dlg.cmdOk.PerformClick()
                End Sub)
            ' The current file becomes the full path gProgDir plus "Settings\" plus the listed
            ' name.
            Assert.Equal(gProgDir & "Settings\" & mOther, gSettingsFileName)
            Assert.False(gLoadNewSettingsFile) ' taken up by the rebuild
            Assert.Equal(2, gNumPanels)
            Assert.Equal("HTML", gPanelSettings(1).Type)
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact>
    Sub DoubleClickLoadsTheChosenFile()
        Dim f = StartWithSettingsFiles()
        Try
            Sign.WithDialog(Of FrmSettingsFileSelector)(
                Sub() f.tsmiSettings.PerformClick(),
                Sub(dlg)
                    Choose(dlg, mOther)
                    ' Nothing in act presses a button here, so the double click itself must close
                    ' the dialog, or WithDialog never returns.
                    Sign.Raise(dlg.lbFileNames, "OnDoubleClick", EventArgs.Empty)
                End Sub)
            Assert.Equal(gProgDir & "Settings\" & mOther, gSettingsFileName)
            Assert.Equal(2, gNumPanels)
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact>
    Sub CopyToDefaultCopiesTheChosenFileOntoTheDefaultOne()
        Dim f = StartWithSettingsFiles()
        Try
            Sign.WithDialog(Of FrmSettingsFileSelector)(
                Sub() f.tsmiSettings.PerformClick(),
                Sub(dlg)
                    Choose(dlg, mOther)
                    dlg.cmdCopy.PerformClick()
                End Sub)
            ' The copy overwrites the file the sign started on (s.xml in the test folder), which
            ' stays the current file and is rebuilt with the copied file's two panels.
            Assert.Equal(gsSettingsFileName, gSettingsFileName)
            Assert.Contains("The other sign", File.ReadAllText(Path.Combine(Sign.FullDir, "s.xml")))
            Assert.Equal(2, gNumPanels)
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact>
    Sub CancelChangesNothing()
        Dim f = StartWithSettingsFiles()
        Try
            Dim before = gSettingsFileName
            Sign.WithDialog(Of FrmSettingsFileSelector)(
                Sub() f.tsmiSettings.PerformClick(),
                Sub(dlg)
                    Choose(dlg, mOther)
                    dlg.cmdCancel.PerformClick()
                End Sub)
            Assert.Equal(before, gSettingsFileName)
            Assert.Equal(1, gNumPanels)
            Assert.Equal("KSDataPort", gPanelSettings(1).Type)
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact>
    Sub MissingSettingsFileIsCopiedFromTheShippedOne()
        Sign.NewFolder()
        ' No Sign.Start here, because it would write the settings file; the named file must not
        ' exist when FrmMain loads.
        gCommandLine = "SettingsFile=" & Sign.Dir & "new.xml"
        Dim f As New FrmMain
        f.Show()
        Sign.Pump(300)
        Try
            Dim shipped = File.ReadAllText(Path.Combine(My.Application.Info.DirectoryPath, "Settings", "DigitalSignControllerSettings.xml"))
            Assert.Equal(shipped, File.ReadAllText(Path.Combine(Sign.FullDir, "new.xml")))
            Assert.Equal(1, gNumPanels)
            Assert.Equal(2, gSystemLabels.Length - 1) ' the date and the time
        Finally
            Sign.Close(f)
        End Try
    End Sub

    <Fact>
    Sub ReloadSettingsFileRereadsAnEditedFile()
        Sign.NewFolder()
        Dim label = "<Element Type=""Label"" FieldSection=""System"" FieldName=""Time""/>"
        Dim f = Sign.Start("<Panel Type=""KSDataPort""><KSDataPort><DisplayElements>" & label & label & label & "</DisplayElements></KSDataPort></Panel>")
        Try
            ' These controls are kept so the test can check that the reload disposes them rather
            ' than only detaching them.
            Dim oldLabels = gPanels(1).Controls.OfType(Of Control)().ToArray()
            Assert.Equal(3, oldLabels.Length)
            ' s.xml is rewritten while the sign runs, so the reload has to read the file from disk
            ' again.
            Sign.WriteFile("s.xml", Sign.Settings("<Panel Type=""HTML""/><Panel Type=""KSDataPort""/><Panel Type=""HTML""/>"))
            f.tsmiReloadSettingsFile.PerformClick()
            Assert.All(oldLabels, Sub(c) Assert.True(c.IsDisposed))
            Assert.Equal(3, gNumPanels)
            Assert.Equal("HTML", gPanelSettings(3).Type)
        Finally
            Sign.Close(f)
        End Try
    End Sub
End Class
