' The licence check stays in force: every test runs as a trial, and no key is made.
Public Class LicenceTests
    <Fact>
    Sub NothingInstalledLeavesATrial()
        Sign.NewFolder()
        ' These variables are for ReadLicInfo to fill.
        Dim serial, trialStatus, users, flags As Integer, sysType As String = "", registered As Boolean, expDate, licDate As Double
        LicDisk1.ReadLicInfo(gProgDir & Sign.Dir, serial, trialStatus, users, sysType, registered, expDate, licDate, flags)
        ' With no licence in the fresh folder, the read gives system type "UT" and trial status 1.
        Assert.Equal("UT", sysType)
        Assert.Equal(1, trialStatus)
        CheckLicense()
        Assert.True(gTrial)
        Assert.False(gIsDealer)
        Assert.Equal("UT", gSysInfoStr)
    End Sub

    <Fact>
    Sub EnterLicenseCodeRefusesBadCodes()
        Sign.NewFolder()
        Dim f = Sign.Start("")
        Try
            ' The first action opens the dialog through the menu, and the second works on the open
            ' dialog.
            Sign.WithDialog(Of FrmProdID)(
                Sub() f.tsmiRegCode.PerformClick(),
                Sub(dlg)
                    ' An empty code asks about removing the licence information rather than
                    ' rejecting the code.
                    dlg.txtProdID.Text = ""
                    Assert.Contains("remove the license information", Sign.MessageBoxText(Sub() dlg.cmdOk.PerformClick()))
                    dlg.txtProdID.Text = "ABCDE"
                    Assert.Equal("Invalid Product ID", Sign.MessageBoxText(Sub() dlg.cmdOk.PerformClick()))
                    ' A 25-character code of accepted characters fails with a different message
                    ' from the short code.
                    dlg.txtProdID.Text = "23456789ABCDEFGHJKMNPRSTU"
                    Assert.Equal("The Product ID is not valid", Sign.MessageBoxText(Sub() dlg.cmdOk.PerformClick()))
                    ' The dialog stays open after every refusal, so Cancel is still needed to
                    ' close it.
                    Assert.True(dlg.Visible)
                    dlg.cmdCancel.PerformClick()
                End Sub)
            Assert.True(gTrial)
            Assert.True(f.tmrTrialMessage.Enabled)
        Finally
            Sign.Close(f)
        End Try
    End Sub

    <Fact>
    Sub ProductIdBoxRejectsLookAlikeCharacters()
        Using dlg As New FrmProdID
            Dim suppressed = Function(key As Keys)
                                 Dim e As New KeyEventArgs(key)
                                 Sign.Raise(dlg.txtProdID, "OnKeyDown", e)
                                 Return e.SuppressKeyPress
                             End Function
            ' The digits 0 and 1 and the letters I, L, O and Q are refused, with or without Shift.
            For Each key In {Keys.D0, Keys.D1, Keys.I, Keys.L, Keys.O, Keys.Q, Keys.Shift Or Keys.I}
                Assert.True(suppressed(key), key.ToString())
            Next
            ' with Shift held, Mono's KeyValue carries the modifier bits too
            For Each key In {Keys.D2, Keys.A, Keys.Z, Keys.Shift Or Keys.A, Keys.Shift Or Keys.ShiftKey}
                ' Shift | ShiftKey is the Shift key pressed on its own, which must not be refused.
                Assert.False(suppressed(key), key.ToString())
            Next
        End Using
    End Sub

    <Fact>
    Sub LicensedRunTurnsTrialWhenTheDataPortSerialNumberDiffers()
        Sign.NewFolder()
        Dim f = Sign.Start("<Panel Type=""KSDataPort""><KSDataPort><UpdateInterval>1</UpdateInterval></KSDataPort></Panel>")
        Try
            Dim data = Function(serial As String, licInfo As String) "SerialNumber=" & serial & vbCrLf & "LicInfo=" & licInfo & vbCrLf & "[Header]" & vbCrLf & "Total=1"
            ' the test's own licensed state for serial 1234
            f.tmrTrialMessage.Enabled = False
            ' The trial notice is closed and cleared, and serial 1234 is set, so the run starts as
            ' licensed.
            gFrmTrialMessage.Dispose()
            gFrmTrialMessage = Nothing
            gKSSerialNumber = 1234
            gTrial = False
            ' The serial KS0001234 matches 1234, and LicInfo holds H, so the run stays licensed.
            UpdateKSDataportDisplay(1, data("KS0001234", "UH"))
            Assert.False(gTrial)
            UpdateKSDataportDisplay(1, data("KS0001234", "U"))
            Assert.True(gTrial, "LicInfo without H")
            ' Trial mode stays set once turned on, so it is cleared before the next case.
            gTrial = False
            UpdateKSDataportDisplay(1, data("KS0009999", "UH"))
            Assert.True(gTrial, "other serial")
            ' Turning trial brings back the notice and its timer.
            Assert.NotNull(gFrmTrialMessage)
            Assert.True(f.tmrTrialMessage.Enabled)
        Finally
            ' Trial is restored so later tests run as a trial, as the other tests expect.
            gTrial = True
            Sign.Close(f)
        End Try
    End Sub
End Class
