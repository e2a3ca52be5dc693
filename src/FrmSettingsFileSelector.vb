' Lists the XML settings files in the program's Settings folder, shows the selected file's
' Description element and a matching screenshot, and hands the choice back through globals. On
' load the list is filled and the current settings file is preselected when it lives in that
' folder. Selecting an item stores its bare name in mSelectedFileName, which OK, double-click,
' Copy and Edit all read. OK and double-click point gSettingsFileName at the chosen file. Copy
' instead copies it onto the default settings file name. Both set gLoadNewSettingsFile before
' closing, while Cancel closes without touching either global.
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath


Public Class FrmSettingsFileSelector
    ' File List from is oldest to newest
    ' Idx = 0 - is blank entry
    ' 7/21/2008  Display only the File name not the full path in the file list box

    Dim mSettingsDir As String
    ''' <summary>
    ''' Bare file name without directory, set only when the list selection changes.
    ''' </summary>
    Dim mSelectedFileName As String

    Private Sub frmSettingsFileSelector_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim iFile As Integer
        ' GetXmlFiles fills this from index 1 and leaves slot 0 unused, so UBound is the file
        ' count; two files give an array of three and iNumFiles = 2.
        Dim TmpFileList(0) As String
        Dim OldFileName As String
        Dim iNumFiles As Integer

        mSettingsDir = gProgDir & "Settings\"
        lblDirectory.Text = mSettingsDir

        GetXmlFiles(TmpFileList)

        iNumFiles = UBound(TmpFileList)

        With lbFileNames.Items
            .Clear()
            For iFile = 1 To iNumFiles
                .Add(TmpFileList(iFile))
            Next iFile
        End With

        ' Find the current file name
        ' 7/21/2008 Make sure gSettings is in the mSettingsDir path or we will List Box item found and removed if not found by fleName only

        If (mSettingsDir.Length < gSettingsFileName.Length) Then
            ' The length test above keeps Substring in range; list indexes are zero-based, hence
            ' iFile - 1.
            If (mSettingsDir = gSettingsFileName.Substring(0, mSettingsDir.Length)) Then
                OldFileName = FileNameOnly(gSettingsFileName)
                For iFile = 1 To iNumFiles
                    If TmpFileList(iFile) = OldFileName Then
                        ' Setting SelectedIndex raises SelectedIndexChanged, which loads the
                        ' description and screenshot; the enables set at the end of Load still
                        ' turn both buttons off afterwards.
                        lbFileNames.SelectedIndex = iFile - 1
                    End If
                Next iFile
            End If
        End If

        ' Load the current file name into form
        If (lbFileNames.SelectedIndex < 0) Then
            ' Current File "Not Find" in File List
            lblFileName.Text = FileNameOnly(gSettingsFileName)
            ' Reached when the current file is outside the folder or not listed; only its name and
            ' description are shown, with no screenshot.
            LoadDescription(gSettingsFileName)
        End If

        ' Setup Tooltips
        ToolTips.SetToolTip(cmdCopy, "Copy selected file to " & gsSettingsFileName)

        ' Set button enables
        cmdCopy.Enabled = False
        cmdOk.Enabled = False

    End Sub

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        ' Copy selected file to default settings file name
        gSettingsFileName = gsSettingsFileName
        ' gSettingsFileName is switched to the default name first, so the copied file is the one
        ' loaded next.
        FileCopy(mSettingsDir & mSelectedFileName, gSettingsFileName)
        gLoadNewSettingsFile = True
        Call Me.Close()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Call SetFileAndExit()
    End Sub

    Private Sub SetFileAndExit()
        ' The selected file is used where it lies, without copying.
        gSettingsFileName = mSettingsDir & mSelectedFileName
        gLoadNewSettingsFile = True
        Call Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Call Me.Close()
    End Sub

    Private Sub GetXmlFiles(ByRef FileList() As String)
        Dim dir As New DirectoryInfo(mSettingsDir)

        Dim files() As FileInfo
        Dim file As FileInfo
        Dim iNumFiles As Integer

        files = dir.GetFiles("*.xml")

        ' Sized for every XML file plus slot 0, then trimmed to the kept count after the loop.
        ReDim FileList(files.GetLength(0))

        iNumFiles = 0
        For Each file In files
            ' The file named after the assembly with an .XML extension is never offered.
            If (file.Name <> My.Application.Info.AssemblyName & ".XML") Then

                iNumFiles = iNumFiles + 1
                FileList(iNumFiles) = file.Name
            End If

        Next file

        ' Remove excess array memory
        ReDim Preserve FileList(iNumFiles)

    End Sub

    Private Sub lbFileNames_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbFileNames.DoubleClick
        If (lbFileNames.SelectedIndex >= 0) Then
            Call SetFileAndExit()
        End If
    End Sub

    Private Sub lbFileNames_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbFileNames.MouseDown
        Dim idx As Integer
        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            ' IndexFromPoint gives -1 off any item; a right-click on an item selects it, so Edit
            ' acts on the clicked file.
            idx = lbFileNames.IndexFromPoint(e.Location)
            If (idx >= 0) Then
                lbFileNames.SelectedIndex = idx
            End If
        End If
    End Sub

    Private Sub lbFileNames_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbFileNames.SelectedIndexChanged
        mSelectedFileName = lbFileNames.SelectedItem.ToString
        ShowCurrentFile()
        cmdCopy.Enabled = True
        cmdOk.Enabled = True
    End Sub

    Private Sub ShowCurrentFile()
        lblFileName.Text = mSelectedFileName
        LoadDescription(MakeFullPath(mSettingsDir, mSelectedFileName))
        LoadScreenShot()
    End Sub

    Public Sub LoadDescription(ByVal FileName As String)
        ' Verify File Exists before attempting Load
        If Not KSFileExists(FileName) Then
            ' A missing file leaves the previous description text in place.
            Exit Sub
        End If

        Dim oNav As XPathNavigator
        Dim oXmlDoc As New XmlDocument
        oXmlDoc.Load(FileName)

        oNav = oXmlDoc.CreateNavigator
        oNav.MoveToRoot()
        ' Positions the navigator on the document's first child node, which GetXMLValue searches
        ' for Description.
        oNav.MoveToFirstChild()

        Dim Description As String = GetXMLValue(oNav, "Description")
        If Description.Length > 0 Then
            rtbDescription.Text = Description
        Else
            rtbDescription.Text = "(No Description in File)"
        End If

    End Sub

    Public Sub LoadScreenShot()
        Dim jpgFile As String
        Dim FileName As String = mSelectedFileName

        ' Remove Extension & add *
        If (FileName.Length > 4) Then
            ' Drops the last four characters, taken as the extension: "Night.xml" becomes "Night",
            ' then Dir looks for "ScreenShots\Night.*".
            FileName = FileName.Substring(0, FileName.Length - 4)
        End If

        jpgFile = Dir(mSettingsDir & "ScreenShots\" & FileName & ".*")
        ' Dir returns only a name, or an empty string when nothing matches, in which case the path
        ' stays empty.
        If (jpgFile.Length > 0) Then
            jpgFile = mSettingsDir & "ScreenShots\" & jpgFile
        End If

        If KSFileExists(jpgFile) Then
            Try
                ' Reading the bytes first means the picture does not hold the file open.
                pbScreenShot.Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(jpgFile)))
            Catch
                ' If file is not of a picture file type show none
                pbScreenShot.Image = Nothing
            End Try
        Else
            pbScreenShot.Image = Nothing
        End If

    End Sub

    Private Sub EditFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditFileToolStripMenuItem.Click
        Dim FileName As String

        FileName = MakeFullPath(mSettingsDir, mSelectedFileName)
        EditSettingsFile(FileName)

    End Sub
End Class
