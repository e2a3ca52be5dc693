' Drives a multi-panel sign display: settings XML is read into parallel global arrays, panel
' controls are built from them, and each call of UpdatePanels refreshes the panels from their
' input files. InitGlobalVars must run first because CheckLicense and ReadSettingsFile both depend
' on gProgDir and gSettingsFileName. ReadSettingsFile fills the window settings, the 1-based
' gPanelSettings and gPanels arrays, and per-type tables that each panel reaches through its
' SettingsPtr; CreatePanels then adds child controls that later code finds by index. UpdatePanels
' rereads changed data files through the shared gCachedFiles cache, evaluates restriction formulas
' with ParseKSDataportFormula and CalcFormula, shows or hides panels, and resets the
' tmrFileChanges interval from the shortest panel interval. Shared helpers parse INI-style text,
' XML values, colours, numbers and paths.
Imports System.Xml
Imports System.Xml.XPath

Module DigitalSignController
  ''' <summary>
  ''' Count of used slots in gPanelSettings and gPanels; both arrays are 1-based, slot 0 stays
  ''' unused, and index j in one always describes the control at index j in the other.
  ''' </summary>
  Public gNumPanels As Integer
  Public gPanelSettings() As udtPanelSettings
  Public gPanels() As Panel
  ''' <summary>
  ''' Sentinel meaning "never" in date fields such as LastTimeStamp and RestrictionLastUsed; the
  ''' code compares against it instead of testing for an unset Date.
  ''' </summary>
  Public ksDate0 As Date = Date.FromOADate(0)
  Public gDebugFlag As Integer

  ''' <summary>
  ''' Number of operator codes; CalcFormula treats token characters Chr(1) to Chr(ksNumOps) as
  ''' operators, so this must equal the number of two-character slots in ksOperators.
  ''' </summary>
  Const ksNumOps As Integer = 24
  ''' <summary>
  ''' Each operator fills a two-character slot, padded with a space, so code c sits at index
  ''' 2*(c-1); for example "+" sits at index 24 and has code 13, and "&gt;=" sits at 36 with code
  ''' 19.
  ''' </summary>
  Const ksOperators As String = "\ @ [ ] ( ) & ~ ^   * / + - !   > < >=<== <>&&||"
  Const ksOpenParenToken As String = Chr(5)
  Const ksCloseParenToken As String = Chr(6)
  ''' <summary>
  ''' Raw command line text searched by GetCommandLineSwitchText; while it is empty every switch
  ''' lookup returns an empty string.
  ''' </summary>
  Public gCommandLine As String = ""
  Public gProgDir As String = ""
  Public gSettingsFileName As String = ""
  ''' <summary>
  ''' Copy of gSettingsFileName taken once argument parsing in InitGlobalVars has finished.
  ''' </summary>
  Public gsSettingsFileName As String = ""
  Public gTrial As Boolean
  Public gIsDealer As Boolean
  Public gSysInfoStr As String
  Public gKSSerialNumber As Integer
  Public gLoadNewSettingsFile As Boolean
  Public gFrmMain As FrmMain
  Public gFrmTrialMessage As FrmTrialMessage
  Public gDefaultKSDataportFile As String
  Public gNumKSDataPortPanels As Integer
  ''' <summary>
  ''' KSDataPort tables indexed by gPanelSettings(j).SettingsPtr; 1-based, with gNumKSDataPortPanels
  ''' used entries and slot 0 unused.
  ''' </summary>
  Public gKSDataPortSettings() As udtKSDataPortSettings
  Public gNumImageViewerSettings As Integer
  ''' <summary>
  ''' ImageViewer tables indexed by SettingsPtr in the same 1-based way, counted by
  ''' gNumImageViewerSettings.
  ''' </summary>
  Public gImageViewerSettings() As udtImageViewerSettings
  Public gNumMediaPlayerSettings As Integer
  ''' <summary>
  ''' MediaPlayer tables indexed by SettingsPtr in the same 1-based way, counted by
  ''' gNumMediaPlayerSettings.
  ''' </summary>
  Public gMediaPlayerSettings() As udtMediaPlayerSettings
  ''' <summary>
  ''' Labels that show the current date or time; CreatePanels rebuilds the list and
  ''' UpdateSystemLabels rewrites their text on every UpdatePanels call.
  ''' </summary>
  Public gSystemLabels() As udtSystemLabels
  Public gNumSystemLabels As Integer

  Public gNumCachedFiles As Integer
  ''' <summary>
  ''' One entry per distinct KSDataPort input file name, shared by every panel that reads that file
  ''' so each change is read once; UpdatePanels appends entries and nothing here removes them.
  ''' </summary>
  Public gCachedFiles() As udtCachedFile

  ''' <summary>
  ''' Outer XML of the settings root element as last loaded by ReadSettingsFile.
  ''' </summary>
  Public mSettingsXML As String = ""

  ''' <summary>
  ''' Must run before CheckLicense and ReadSettingsFile, which both rely on gProgDir and
  ''' gSettingsFileName set here.
  ''' </summary>
  Public Sub InitGlobalVars()
    Dim lArgv As Integer
    Dim sArgv1 As String
    Dim sArg As String
    Dim iPos As Integer

    ksDate0 = Date.FromOADate(0)
    ' DirectoryPath is taken without a trailing backslash, so one is added; the name searches
    ' below depend on it.
    gProgDir = My.Application.Info.DirectoryPath & "\"


    'find the program directory
    iPos = InStrRev(gProgDir, "\" & My.Application.Info.AssemblyName & "\" & My.Application.Info.AssemblyName & "\")
    ' With assembly name App, a run folder C:\src\App\App\bin\Debug\ matches the doubled name and
    ' is cut to C:\src\, keeping the backslash in front of the first App.
    If iPos > 0 Then
      gProgDir = Left(gProgDir, iPos)
    Else
      ' Otherwise a single name match keeps everything up to and including "\App\", so
      ' C:\x\App\bin\ becomes C:\x\App\; with no match the run folder is used as it is.
      iPos = InStrRev(gProgDir, "\" & My.Application.Info.AssemblyName & "\")
      If iPos > 0 Then
        gProgDir = Left(gProgDir, iPos + Len("\" & My.Application.Info.AssemblyName & "\") - 1)
      End If
    End If


    gSettingsFileName = gProgDir & "DigitalSignControllerSettings.xml"


    ' A SettingsFile= switch in gCommandLine takes priority over positional arguments.
    sArgv1 = GetCommandLineSwitchText("SettingsFile")
    If sArgv1.Length > 0 Then
      gSettingsFileName = MakeFullPath(gProgDir, sArgv1)
    ElseIf My.Application.CommandLineArgs.Count > 0 Then
      lArgv = 0
      ' Positional scan: the word after /D is skipped as that switch's value, words containing "="
      ' are taken as switches, and the first remaining word becomes the settings file; later words
      ' are ignored.
      For Each sArg In My.Application.CommandLineArgs
        If lArgv = 1 Then  '/d switch
          lArgv = 0
        ElseIf UCase(sArg) = "/D" Then
          lArgv = 1
        Else
          iPos = InStr(sArg, "=")
          If iPos = 0 Then  'settingsfile is not a switch so it's name is a full path file name
            sArgv1 = sArg
            gSettingsFileName = MakeFullPath(gProgDir, sArgv1)
            Exit For
          End If
        End If
      Next
    End If
    gsSettingsFileName = gSettingsFileName

    'Make sure there is a settings file in the program directory
    If KSFileExists(gSettingsFileName) = False Then
      sArg = gProgDir & "Settings\" & FileNameOnly(gSettingsFileName)
      If KSFileExists(sArg) Then
        FileSystem.FileCopy(sArg, gSettingsFileName)
      Else
        sArg = gProgDir & "Settings\DigitalSignControllerSettings.xml"
        If KSFileExists(sArg) Then
          FileSystem.FileCopy(sArg, gSettingsFileName)
        End If

      End If
    End If

    ' Cleared here so that only a DefaultKSDataportFile entry read by GetSettingsProgramWindow can
    ' set it.
    gDefaultKSDataportFile = ""

  End Sub

  ''' <summary>
  ''' Sets gSysInfoStr, gKSSerialNumber, gTrial and gIsDealer. Sources are tried in order, each only
  ''' while sLicMsg is still empty: license files in the parent of gProgDir, then the folders named
  ''' by two install-folder registry values, then an encrypted registry value. Needs gProgDir from
  ''' InitGlobalVars.
  ''' </summary>
  Public Sub CheckLicense()

    Dim iPos As Integer
    Dim sDir As String
    Dim sEncryptedData As String
    Dim objSimple3Des As Functions.Simple3Des
    Dim sKey As String
    Dim objValue2 As Object

    ' Default info string; it holds none of the H, A or D letters tested below, so when no source
    ' supplies info the program stays in trial mode.
    gSysInfoStr = "UT"

    Dim sLicMsg As String = ""

    Const mProgramDescription As String = "DigitalSignController"

    'look for the .ksLic file in the folder above the program directory
    If gProgDir.Length > 0 Then
      ' Searches for the previous backslash, skipping the trailing one, so C:\x\App\ gives C:\x\
      ' as the parent folder.
      iPos = InStrRev(gProgDir, "\", gProgDir.Length - 1)
      If iPos > 0 Then
        sDir = Left(gProgDir, iPos)
        sLicMsg = GetSysInfoFromKSLicFiles(sDir)
      End If
    End If

    If sLicMsg.Length = 0 Then
      'this will use the folder specified in the install
      'it's the program directory. It must be the same for your program and Keystroke.
      objValue2 = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\DALTETEC\KeystrokePOS", "InstallFolderV7", "")
      ' GetValue returns Nothing when the key is absent and the given default when only the value
      ' is absent, so both cases end as an empty folder and the step is skipped.
      If objValue2 Is Nothing Then sDir = "" Else sDir = CStr(objValue2)
      If sDir.Length > 0 Then sLicMsg = GetSysInfoFromKSLicFiles(sDir)
    End If

    'Can not find the .ksLic file look in the default folder
    If sLicMsg.Length = 0 Then
      'this will the default directory: C:\Program Files\DALTETEC\Version 7\
      objValue2 = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\DALTETEC\KeystrokePOS", "InstallFolder", "")
      If objValue2 Is Nothing Then sDir = "" Else sDir = CStr(objValue2)
      If sDir.Length > 0 Then sLicMsg = GetSysInfoFromKSLicFiles(sDir)
    End If


    'this is using the old method of getting the license info from the registry
    'it would be better to get the license info from the .ksLic file.
    If sLicMsg.Length = 0 Then
      ' The registry data is decrypted with a key derived in two steps: a Simple3Des keyed by the
      ' motherboard serial number encrypts the program description, and that result keys the
      ' second Simple3Des that decrypts the stored value.
      objValue2 = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\DALTETEC\KeystrokePOS", "LicenseInfo", Nothing)
      If objValue2 Is Nothing Then sEncryptedData = "" Else sEncryptedData = CStr(objValue2)
      If sEncryptedData.Length > 0 Then
        sKey = Functions.GetMotherboardSerialNumber()
        objSimple3Des = New Functions.Simple3Des(sKey)
        sKey = objSimple3Des.EncryptData(mProgramDescription)
        objSimple3Des = Nothing

        objSimple3Des = New Functions.Simple3Des(sKey)
        sLicMsg = objSimple3Des.DecryptData(sEncryptedData)
        objSimple3Des = Nothing
        ' A valid decrypted string is "KS", seven serial digits, then the info letters;
        ' KS1234567HX gives serial 1234567 and info HX. Anything under ten characters or without
        ' the KS prefix is discarded.
        If sLicMsg.Length > 9 Then
          If Left(sLicMsg, 2) = "KS" Then
            gKSSerialNumber = KPCInt(Mid(sLicMsg, 3, 7))
            sLicMsg = Mid(sLicMsg, 10)
          Else
            sLicMsg = ""
          End If
        Else
          sLicMsg = ""
        End If
      Else
        sLicMsg = ""
      End If
    End If

    If sLicMsg.Length > 0 Then gSysInfoStr = sLicMsg

    'the H bit forces a full version
    'an A bit together with a D bit is a dealer version
    gTrial = True
    gIsDealer = False
    ' The letter tests are case-insensitive and match anywhere in the string, so a lower-case h
    ' also gives the full version; H is checked before the A and D pair.
    If InStr(gSysInfoStr, "H", CompareMethod.Text) <> 0 Then
      gTrial = False
    ElseIf (InStr(gSysInfoStr, "A", CompareMethod.Text) <> 0) And (InStr(gSysInfoStr, "D", CompareMethod.Text) <> 0) Then
      gTrial = False
      gIsDealer = True
    End If

  End Sub

  ''' <summary>
  ''' Reads license data from the folder KSDir through LicDisk1.ReadLicInfo, which is passed
  ''' gKSSerialNumber. A "UT" result is turned into an empty string so CheckLicense moves on to its
  ''' next source.
  ''' </summary>
  Public Function GetSysInfoFromKSLicFiles(ByVal KSDir As String) As String
    'read the licensing .ksLic file
    Dim sMsg As String = ""
    Dim iVersion As Integer
    Dim dLastUpdate As Double
    Dim lValue As Integer
    Dim dTestLastUpdate As Double
    Dim iTestValue As Integer

    LicDisk1.ReadLicInfo(KSDir, gKSSerialNumber, iVersion, lValue, sMsg, False, dLastUpdate, dTestLastUpdate, iTestValue)

    If sMsg = "UT" Then sMsg = ""
    Return sMsg

  End Function

  'open the settings file in notepad to edit it
  Public Sub EditSettingsFile(ByVal FileName As String)
    ' Any error raised by Shell is swallowed, so a failed launch shows nothing.
    Try
      Shell("NOTEPAD """ & FileName & """", vbNormalFocus)
    Catch
    End Try
  End Sub

  'Read the settings file
  Public Sub ReadSettingsFile()
    ' Load order matters: GetSettingsProgramWindow sets gDefaultKSDataportFile, which
    ' GetSettingsKSDataPort then uses for KSDataPort panels that name no input file. A missing
    ' file leaves every global as it was; a malformed file makes Load throw to the caller.
    Dim xmlDoc As XmlDocument
    If KSFileExists(gSettingsFileName) = False Then
      Exit Sub
    End If
    xmlDoc = New XmlDocument
    xmlDoc.Load(gSettingsFileName)
    Dim root As XPathNavigator
    'set node context to root of xml document, the top of the document.
    root = xmlDoc.CreateNavigator()
    root.MoveToRoot()
    'move context from root to the first childnode (DigitalSignControllerSettings)
    root.MoveToFirstChild()
    mSettingsXML = root.OuterXml

    'read the program settings
    GetSettingsProgramWindow(root)

    'read the panel setttings
    GetSettingsPanels(root)


  End Sub

  ''' <summary>
  ''' Only values present in the XML overwrite FontSettings, so the caller's values act as defaults.
  ''' A units attribute on the Size element, whatever its value, marks the size as a percentage;
  ''' without one the size is in pixels. A non-numeric Size makes CDbl throw, and nothing here
  ''' catches it.
  ''' </summary>
  Sub GetSettingsFont(ByVal nav As XPathNavigator, ByRef FontSettings As udtFontSettings)
    Dim sText As String
    Dim sText2 As String

    sText = GetXMLValue(nav, "Name")
    If Len(sText) > 0 Then
      FontSettings.Name = sText
    End If

    sText = GetXMLValue(nav, "Size")
    If Len(sText) > 0 Then
      sText2 = GetXMLValueAttrib(nav, "Size", "units")
      If Len(sText2) > 0 Then
        FontSettings.Size.Units = enUnits.Percentage
      Else
        FontSettings.Size.Units = enUnits.Pixels
      End If
      FontSettings.Size.Value = CDbl(sText)
    End If

    sText = GetXMLValue(nav, "Bold")
    If Len(sText) > 0 Then
      FontSettings.Bold = KPCTrueFalse(sText)
    End If

  End Sub

  ''' <summary>
  ''' Reads DefaultKSDataportFile and the ProgramWindow element, placing and styling gFrmMain. The
  ''' command-line data file override (KSDataportFile=, or the word after /D) is applied only when
  ''' the settings file already gives a default.
  ''' </summary>
  Sub GetSettingsProgramWindow(ByVal root As XPathNavigator)
    Dim nav As XPathNavigator
    Dim sText As String
    Dim ScreenNum As Integer
    Dim workingScreen As Screen
    Dim ctlPosition As udtPosition
    Dim margins As udtMargins

    If root.HasChildren = False Then
      Exit Sub
    End If

    nav = root.Clone
    sText = GetXMLValue(nav, "DefaultKSDataportFile")
    If sText.Length > 0 Then
      gDefaultKSDataportFile = sText
      sText = GetCommandLineSwitchText("KSDataportFile")
      If sText.Length = 0 Then
        sText = GetCommandLineSwitchText("/D")
      End If
      If sText.Length > 0 Then
        gDefaultKSDataportFile = MakeFullPath(gProgDir, sText)
      End If
    End If

    If nav.MoveToChild("ProgramWindow", "") Then
      If nav.HasChildren Then

        'screen number
        sText = GetXMLValue(nav, "ScreenNumber")
        If sText.Length > 0 Then
          ScreenNum = KPCInt(sText)
        Else
          ScreenNum = 0
        End If
        workingScreen = Screen.PrimaryScreen
        ' Screen numbers are 1-based; 0, 1, a missing value or a number above the screen count
        ' keep the primary screen, while ScreenNumber 2 picks AllScreens(1).
        If ScreenNum > 1 AndAlso ScreenNum <= (Screen.AllScreens.GetUpperBound(0) + 1) Then
          workingScreen = Screen.AllScreens(ScreenNum - 1)
        End If

        If nav.MoveToChild("Position", "") Then
          GetSettingsPosition(nav, ctlPosition)
          ' The window is placed in screen coordinates: the working area's left and top are the
          ' offsets, and Flags 1 keeps the right and bottom limits relative to them. margins is an
          ' unset local, so all four margins are zero percent.
          SetElementSize(workingScreen.WorkingArea.Left, workingScreen.WorkingArea.Top, _
            workingScreen.WorkingArea.Width(), workingScreen.WorkingArea.Height(), _
            ctlPosition, margins, gFrmMain, 1)
          nav.MoveToParent()
        End If

        sText = GetXMLValue(nav, "State")
        gFrmMain.SetWindowState(sText)

        'background color
        sText = GetXMLValue(nav, "BackColor")
        If sText.Length > 0 Then
          gFrmMain.BackColor = KPCColor(sText)
        End If

        sText = GetXMLValue(nav, "Title")
        If sText.Length > 0 Then
          gFrmMain.Text = sText
        End If

      End If
      nav.MoveToParent()
    End If

  End Sub

  ''' <summary>
  ''' Reads a number and its units for a child element or attribute named sName. Units default to
  ''' percentage; a units attribute of pixels or percentage, in any letter case, overrides, and
  ''' other values are ignored. A missing name leaves RelPoint untouched, so callers preset
  ''' defaults.
  ''' </summary>
  Public Sub GetSettingsPoint(ByVal nav As XPathNavigator, ByVal sName As String, _
        ByRef RelPoint As udtRelPoint)
    Dim sText As String
    Dim sText2 As String
    sText = GetXMLValue(nav, sName)
    If Len(sText) > 0 Then
      RelPoint.Value = CDbl(sText)
      RelPoint.Units = enUnits.Percentage
      sText2 = GetXMLValueAttrib(nav, sName, "units")
      If Len(sText2) > 0 Then
        Select Case UCase(sText2)
          Case "PIXELS"
            RelPoint.Units = enUnits.Pixels
          Case "PERCENTAGE"
            RelPoint.Units = enUnits.Percentage
        End Select

      End If
    End If
  End Sub

  ''' <summary>
  ''' All is applied to every side first and then Left, Top, Right and Bottom override one by one;
  ''' All=2 with Left=5 gives margins 5, 2, 2, 2 in the same units.
  ''' </summary>
  Public Sub GetSettingsMargins(ByVal nav As XPathNavigator, ByRef marginSettings As udtMargins)
    If Len(GetXMLValue(nav, "All")) > 0 Then
      GetSettingsPoint(nav, "All", marginSettings.Left)
      marginSettings.Top.Value = marginSettings.Left.Value
      marginSettings.Right.Value = marginSettings.Left.Value
      marginSettings.Bottom.Value = marginSettings.Left.Value
      marginSettings.Top.Units = marginSettings.Left.Units
      marginSettings.Right.Units = marginSettings.Left.Units
      marginSettings.Bottom.Units = marginSettings.Left.Units
    End If
    GetSettingsPoint(nav, "Left", marginSettings.Left)
    GetSettingsPoint(nav, "Top", marginSettings.Top)
    GetSettingsPoint(nav, "Right", marginSettings.Right)
    GetSettingsPoint(nav, "Bottom", marginSettings.Bottom)
  End Sub

  ''' <summary>
  ''' Sides absent from the XML keep whatever the caller had stored.
  ''' </summary>
  Public Sub GetSettingsPosition(ByVal nav As XPathNavigator, ByRef positionSettings As udtPosition)
    GetSettingsPoint(nav, "Left", positionSettings.Left)
    GetSettingsPoint(nav, "Top", positionSettings.Top)
    GetSettingsPoint(nav, "Width", positionSettings.Width)
    GetSettingsPoint(nav, "Height", positionSettings.Height)
  End Sub

  ''' <summary>
  ''' Each child of the Panels element becomes a new slot appended at gNumPanels+1 in gPanelSettings
  ''' and gPanels, with a new Panel control. Defaults are written first, then the shared
  ''' Restriction, Position and Margin children, then the type-specific child chosen by the Type
  ''' attribute, then colour, background image and border. Every panel is added to gFrmMain hidden;
  ''' CreatePanels fills it later.
  ''' </summary>
  Sub GetSettingsPanels(ByVal root As XPathNavigator)
    Dim node As System.Xml.XmlNode
    Dim sText As String
    Dim k As Integer
    Dim iVolume As Integer
    Dim numPanelnodes As Integer
    Dim objPanel As Panel
    ' Clears the form and leaves gKSDataPortSettings with only the unused slot 0, so SettingsPtr
    ' values handed out below start at 1.
    gFrmMain.RemoveAllPanels()
    gNumKSDataPortPanels = 0
    ReDim gKSDataPortSettings(gNumKSDataPortPanels)

    If root.HasChildren = False Then
      Exit Sub
    End If

    Dim nav As XPathNavigator = root.Clone
    If nav.MoveToChild("Panels", "") = False Then
      Exit Sub
    End If
    If nav.HasChildren = False Then
      Exit Sub
    End If
    Dim iXMLNode As System.Xml.IHasXmlNode = nav
    Dim PanelsNode As System.Xml.XmlNode = iXMLNode.GetNode
    numPanelnodes = PanelsNode.ChildNodes.Count

    For k = 1 To numPanelnodes
      node = PanelsNode.ChildNodes(k - 1)
      gNumPanels = gNumPanels + 1
      ' ReDim Preserve grows both parallel arrays by one; the new gPanelSettings slot starts
      ' zeroed, so its SettingsPtr is 0 and the type branches below allocate a table entry for it.
      ReDim Preserve gPanelSettings(gNumPanels)
      ReDim Preserve gPanels(gNumPanels)
      gPanels(gNumPanels) = New Panel
      objPanel = gPanels(gNumPanels)
      'move the xmlnode into the nav object to use the same routines even though
      ' we don't need to search for the path in this instance

      nav = node.CreateNavigator
      With gPanelSettings(gNumPanels)
        .InputFile = ""
        .UpdateInterval = 0
        .MaxUpdateInterval = 0
        .Position.Left.Value = 0
        .Position.Left.Units = enUnits.Percentage
        .Position.Top.Value = 0
        .Position.Top.Units = enUnits.Percentage
        .Position.Width.Value = 100
        .Position.Width.Units = enUnits.Percentage
        .Position.Height.Value = 100
        .Position.Height.Units = enUnits.Percentage
        .Margins.Left.Value = 1
        .Margins.Left.Units = enUnits.Percentage
        .Margins.Top.Value = 1
        .Margins.Top.Units = enUnits.Percentage
        .Margins.Right.Value = 1
        .Margins.Right.Units = enUnits.Percentage
        .Margins.Bottom.Value = 1
        .Margins.Bottom.Units = enUnits.Percentage
        .Restriction.Action = ""
        .Restriction.Formula = ""
        .Restriction.MinTime = 0
        .Restriction.MaxTime = 0
        .Restriction.RestrictionLastUsed = ksDate0
        .Restriction.MinTimeInUse = False
        ' The Select below compares Type in upper case, so HTML, Html and html all match.
        .Type = nav.GetAttribute("Type", "")

        'get the type specific settings
        If nav.MoveToChild("Restriction", "") Then
          .Restriction.Action = nav.GetAttribute("Action", "")
          ' The formula is stored XML-decoded, the form ParseKSDataportFormula reads. Missing or
          ' non-numeric MinSeconds and MaxSeconds become 0, which turns those timeouts off.
          .Restriction.Formula = Functions.XmlDecode(GetXMLValue(nav, "Formula"))
          .Restriction.MinTime = KPCDbl(nav.GetAttribute("MinSeconds", ""))
          .Restriction.MaxTime = KPCDbl(nav.GetAttribute("MaxSeconds", ""))
          nav.MoveToParent()
        End If

        If nav.MoveToChild("Position", "") Then
          GetSettingsPosition(nav, .Position)
          nav.MoveToParent()
        End If

        If nav.MoveToChild("Margin", "") Then
          GetSettingsMargins(nav, .Margins)
          nav.MoveToParent()
        End If


        Select Case UCase(.Type)
          Case "HTML"
            If nav.MoveToChild("HTML", "") Then
              .InputFile = GetXMLValue(nav, "InputFile")
              ' For HTML and the other non-KSDataPort types the panel refreshes at exactly this
              ' interval; a missing value gives 0, and UpdatePanels never refreshes a panel whose
              ' interval is 0.
              sText = GetXMLValue(nav, "UpdateInterval")
              If sText.Length > 0 Then
                gPanelSettings(gNumPanels).MaxUpdateInterval = KPCDbl(sText)
              Else
                gPanelSettings(gNumPanels).MaxUpdateInterval = 0
              End If
              gPanelSettings(gNumPanels).UpdateInterval = gPanelSettings(gNumPanels).MaxUpdateInterval
              nav.MoveToParent()
            End If

          Case "IMAGEVIEWER"
            If nav.MoveToChild("ImageViewer", "") Then

              'input file
              sText = GetXMLValue(nav, "InputFile")
              .InputFile = sText

              'update interval in seconds
              sText = GetXMLValue(nav, "UpdateInterval")
              If sText.Length > 0 Then
                gPanelSettings(gNumPanels).MaxUpdateInterval = KPCDbl(sText)
              Else
                gPanelSettings(gNumPanels).MaxUpdateInterval = 0
              End If
              gPanelSettings(gNumPanels).UpdateInterval = gPanelSettings(gNumPanels).MaxUpdateInterval

              ' Each ImageViewer panel gets its own table entry; the With block below writes the
              ' newest entry, which is the one just allocated.
              If gPanelSettings(gNumPanels).SettingsPtr = 0 Then
                gNumImageViewerSettings = gNumImageViewerSettings + 1
                ReDim Preserve gImageViewerSettings(gNumImageViewerSettings)
                gPanelSettings(gNumPanels).SettingsPtr = gNumImageViewerSettings
              End If

              With gImageViewerSettings(gNumImageViewerSettings)

                'layout
                sText = GetXMLValue(nav, "Layout")
                If sText.Length > 0 Then
                  ' Layout names are matched case-sensitively; Fill maps to Stretch, TopLeft to
                  ' None, and any other or missing name to Stretch.
                  Select Case sText
                    Case "Tile"
                      .Layout = ImageLayout.Tile
                    Case "Center"
                      .Layout = ImageLayout.Center
                    Case "Fill"
                      .Layout = ImageLayout.Stretch
                    Case "Zoom"
                      .Layout = ImageLayout.Zoom
                    Case "TopLeft"
                      .Layout = ImageLayout.None
                    Case Else
                      .Layout = ImageLayout.Stretch
                  End Select
                Else
                  .Layout = ImageLayout.Stretch
                End If

              End With

              'end of with gImageViewerSettings(gNumImageViewerSettings)
              nav.MoveToParent()
            End If

          Case "MEDIAPLAYER"
            If nav.MoveToChild("MediaPlayer", "") Then

              'input file
              sText = GetXMLValue(nav, "InputFile")
              .InputFile = sText

              'update interval in seconds
              sText = GetXMLValue(nav, "UpdateInterval")
              If sText.Length > 0 Then
                gPanelSettings(gNumPanels).MaxUpdateInterval = KPCDbl(sText)
              Else
                gPanelSettings(gNumPanels).MaxUpdateInterval = 0
              End If
              gPanelSettings(gNumPanels).UpdateInterval = gPanelSettings(gNumPanels).MaxUpdateInterval

              If gPanelSettings(gNumPanels).SettingsPtr = 0 Then
                gNumMediaPlayerSettings = gNumMediaPlayerSettings + 1
                ReDim Preserve gMediaPlayerSettings(gNumMediaPlayerSettings)
                gPanelSettings(gNumPanels).SettingsPtr = gNumMediaPlayerSettings
              End If
              With gMediaPlayerSettings(gNumMediaPlayerSettings)

                'alignment values used when the image size doesn't match the panel size.
                '   can be:
                '     left, center, right
                sText = UCase(TrimAll(GetXMLValue(nav, "Alignment")))
                ' Alignment codes are 0 fill, 1 left, 2 center and 4 right, as SetMediaPlayerSize
                ' reads them; an unknown or missing value gives 0.
                Select Case sText
                  Case "LEFT"
                    .Alignment = 1
                  Case "CENTER"
                    .Alignment = 2
                  Case "RIGHT"
                    .Alignment = 4
                  Case Else
                    .Alignment = 0
                End Select

                'volume 0 to 100. Used to control the volume of the mediaplayer
                sText = GetXMLValue(nav, "Volume")
                ' Volume is clamped to 0..100, so 150 becomes 100 and -5 becomes 0; when absent
                ' the field keeps the zero it had in the fresh entry.
                If sText.Length > 0 Then
                  iVolume = KPCInt(sText)
                  If iVolume < 0 Then
                    iVolume = 0
                  ElseIf iVolume > 100 Then
                    iVolume = 100
                  End If
                  .Volume = iVolume
                End If


                'SoundOn = True | False. Used to turn the sound on or off in the mediaplayer
                '   if not set use the value for the media file
                sText = GetXMLValue(nav, "SoundOn")
                If sText.Length > 0 Then
                  If KPCTrueFalse(sText) Then
                    .SoundOn = 1
                  Else
                    .SoundOn = 0
                  End If
                Else
                  .SoundOn = -1 'default - use values from the media file
                End If

              End With

              'end of with gMediaPlayerSettings(gNumMediaPlayerSettings)
              nav.MoveToParent()
            End If

          Case "KSDATAPORT"
            If nav.MoveToChild("KSDataPort", "") Then
              ' GetSettingsKSDataPort writes to the panel at gNumPanels, so it must run after the
              ' slot above has been allocated.
              GetSettingsKSDataPort(nav)
              nav.MoveToParent()
            End If

        End Select

        'background color
        sText = GetXMLValue(nav, "BackColor")
        If sText.Length > 0 Then
          objPanel.BackColor = KPCColor(sText)
        End If

        'backgroundImage
        If nav.MoveToChild("BackgroundImage", "") Then
          sText = GetXMLValue(nav, "FileName")
          If sText.Length > 0 Then
            ' LoadPicture resolves relative names against gProgDir and returns Nothing on failure,
            ' so a bad file leaves the panel without an image.
            objPanel.BackgroundImage = LoadPicture(sText)
          Else
            objPanel.BackgroundImage = Nothing
          End If
          sText = GetXMLValue(nav, "Layout")
          If sText.Length > 0 Then
            Select Case sText
              Case "Tile"
                objPanel.BackgroundImageLayout = ImageLayout.Tile
              Case "Center"
                objPanel.BackgroundImageLayout = ImageLayout.Center
              Case "Fill"
                objPanel.BackgroundImageLayout = ImageLayout.Stretch
              Case "Zoom"
                objPanel.BackgroundImageLayout = ImageLayout.Zoom
              Case "TopLeft"
                objPanel.BackgroundImageLayout = ImageLayout.None
              Case Else
                objPanel.BackgroundImageLayout = ImageLayout.Stretch
            End Select
          Else
            objPanel.BackgroundImageLayout = ImageLayout.Stretch
          End If
          nav.MoveToParent()
        End If

        'border
        sText = TrimAll(GetXMLValue(nav, "BorderStyle"))
        ' Empty or unknown BorderStyle text gives ThinLine; NONE and 3D are matched in any letter
        ' case.
        If sText.Length = 0 Then
          gPanelSettings(gNumPanels).BorderStyle = enBorderStyle.ThinLine
        Else
          Select Case UCase(sText)
            Case "NONE"
              gPanelSettings(gNumPanels).BorderStyle = enBorderStyle.Empty
            Case "3D"
              gPanelSettings(gNumPanels).BorderStyle = enBorderStyle.ThreeD
            Case Else
              gPanelSettings(gNumPanels).BorderStyle = enBorderStyle.ThinLine
          End Select
        End If
        Select Case gPanelSettings(gNumPanels).BorderStyle
          Case enBorderStyle.ThreeD
            objPanel.BorderStyle = BorderStyle.Fixed3D
          Case enBorderStyle.ThinLine
            objPanel.BorderStyle = BorderStyle.FixedSingle
          Case enBorderStyle.Empty
            objPanel.BorderStyle = BorderStyle.None
          Case Else
            objPanel.BorderStyle = BorderStyle.FixedSingle
        End Select
        'border color
        sText = GetXMLValue(nav, "BorderColor")
        If sText.Length > 0 Then
          gPanelSettings(gNumPanels).BorderColor = KPCColor(sText)
        Else
          gPanelSettings(gNumPanels).BorderColor = Color.Black
        End If
        'border width
        sText = GetXMLValue(nav, "BorderWidth")
        If sText.Length > 0 Then
          gPanelSettings(gNumPanels).BorderWidth = KPCInt(sText)
        Else
          gPanelSettings(gNumPanels).BorderWidth = 1
        End If
        'a custom thin border is drawn by the program, so switch off the panel border
        If gPanelSettings(gNumPanels).BorderStyle = enBorderStyle.ThinLine Then
          ' The control's own border stays only for a plain 1-pixel black ThinLine; any other
          ' width or colour removes it, and SetImageViewerSize and SetMediaPlayerSize then inset
          ' the content by BorderWidth to leave room for it.
          If (gPanelSettings(gNumPanels).BorderWidth <> 1) Or (gPanelSettings(gNumPanels).BorderColor <> Color.Black) Then
            objPanel.BorderStyle = BorderStyle.None
          End If
        End If

        'add the panel to the form and make it invisible to start up
        objPanel.Visible = False
        ' Each panel gets the main context menu; it stays hidden until a restriction or other code
        ' shows it.
        objPanel.ContextMenuStrip = gFrmMain.cmsMain
        gFrmMain.AddPanel(objPanel)
      End With
    Next k

  End Sub

  ''' <summary>
  ''' Only the listed characters are removed, and only at the two ends; inner whitespace stays.
  ''' </summary>
  Public Function TrimAll(ByVal Text As String) As String
    'trims null, space, CR, LF and tab
    Return Text.Trim(Chr(0), " "c, Chr(13), Chr(10), Chr(9))
  End Function

  ''' <summary>
  ''' Fills the KSDataPort table entry for the newest panel, gPanelSettings(gNumPanels), so it
  ''' relies on GetSettingsPanels having just appended that panel. root must point at the KSDataPort
  ''' element; with no children the panel gets no entry and keeps SettingsPtr 0, which CreatePanels
  ''' and UpdateKSDataportDisplay skip.
  ''' </summary>
  Public Sub GetSettingsKSDataPort(ByVal root As XPathNavigator)
    Dim node As System.Xml.XmlNode
    Dim nodeNav As XPathNavigator
    Dim objPanel As Panel
    Dim sText As String
    Dim k, m As Integer
    Dim numNodes As Integer
    If root.HasChildren = False Then
      Exit Sub
    End If

    If gPanelSettings(gNumPanels).SettingsPtr = 0 Then
      gNumKSDataPortPanels = gNumKSDataPortPanels + 1
      ReDim Preserve gKSDataPortSettings(gNumKSDataPortPanels)
      gPanelSettings(gNumPanels).SettingsPtr = gNumKSDataPortPanels
    End If

    Dim nav As XPathNavigator = root.Clone

    sText = GetXMLValue(nav, "InputFile")
    If sText.Length > 0 Then
      gPanelSettings(gNumPanels).InputFile = sText
    Else
      gPanelSettings(gNumPanels).InputFile = gDefaultKSDataportFile
    End If

    sText = GetXMLValue(nav, "UpdateInterval")
    If sText.Length > 0 Then
      gPanelSettings(gNumPanels).MaxUpdateInterval = KPCDbl(sText)
    Else
      gPanelSettings(gNumPanels).MaxUpdateInterval = 1
    End If
    ' Polling starts at a hundredth of the maximum and UpdatePanels doubles it after each
    ' unchanged check; a missing UpdateInterval gives a 1 second maximum, so checks begin every
    ' 0.01 s.
    gPanelSettings(gNumPanels).UpdateInterval = gPanelSettings(gNumPanels).MaxUpdateInterval / 100

    'Variables
    If nav.MoveToChild("Variables", "") Then
      If nav.HasChildren Then
        Dim iXMLNode As System.Xml.IHasXmlNode = nav
        Dim VariablesNode As System.Xml.XmlNode = iXMLNode.GetNode
        numNodes = VariablesNode.ChildNodes.Count
        With gKSDataPortSettings(gNumKSDataPortPanels)
          .NumVariables = numNodes
          ' Variables are 1-based with slot 0 unused; duplicate names are stored, but lookups stop
          ' at the first match.
          ReDim Preserve .Variables(numNodes)
          For k = 1 To numNodes
            node = VariablesNode.ChildNodes(k - 1)
            nodeNav = node.CreateNavigator
            .Variables(k).Name = nodeNav.GetAttribute("Name", "")
            .Variables(k).Formula = Functions.XmlDecode(GetXMLValue(nodeNav, "Formula"))
          Next
        End With

      End If '.HasChildren = True
      nav.MoveToParent()
    End If '.MoveToChild("Variables", "")

    'Display Elements
    If nav.MoveToChild("DisplayElements", "") Then
      If nav.HasChildren Then
        objPanel = gPanels(gNumPanels)
        Dim iXMLNode As System.Xml.IHasXmlNode = nav
        Dim displayElementsNode As System.Xml.XmlNode = iXMLNode.GetNode
        numNodes = displayElementsNode.ChildNodes.Count
        With gKSDataPortSettings(gNumKSDataPortPanels)
          .NumDisplayElements = numNodes
          ReDim Preserve .DisplayElements(.NumDisplayElements)
          For k = 1 To numNodes
            'the elements are stored in reverse order
            m = 1 + numNodes - k
            node = displayElementsNode.ChildNodes(k - 1)
            nodeNav = node.CreateNavigator
            With .DisplayElements(m)
              .Type = nodeNav.GetAttribute("Type", "")
              .FieldSection = nodeNav.GetAttribute("FieldSection", "")
              .FieldName = nodeNav.GetAttribute("FieldName", "")
              .Text = nodeNav.GetAttribute("Text", "")
              ' Style values are kept as raw text; CreatePanels converts alignment, border style
              ' and colours when it builds the controls.
              .Alignment = GetXMLValue(nodeNav, "Alignment")
              .BackColor = GetXMLValue(nodeNav, "BackColor")
              .ForeColor = GetXMLValue(nodeNav, "ForeColor")
              .BorderStyle = GetXMLValue(nodeNav, "BorderStyle")
              ' A missing or non-numeric NumRows gives 0.
              .NumRows = KPCInt(GetXMLValue(nodeNav, "NumRows"))
              .RowHeightStr = GetXMLValue(nodeNav, "RowHeight")
              .AltLineColor = GetXMLValue(nodeNav, "AltLineColor")
              If nodeNav.MoveToChild("Position", "") Then
                GetSettingsPosition(nodeNav, .Position)
                nodeNav.MoveToParent()
              End If
              If nodeNav.MoveToChild("Margin", "") Then
                GetSettingsMargins(nodeNav, .Margins)
                nodeNav.MoveToParent()
              End If
              If nodeNav.MoveToChild("Font", "") Then
                GetSettingsFont(nodeNav, .FontSettings)
                nodeNav.MoveToParent()
              End If
            End With
          Next

        End With

      End If '.HasChildren = True
      nav.MoveToParent()
    End If ' .MoveToChild("DisplayElements","")

  End Sub

  ''' <summary>
  ''' Builds child controls for each panel that has none yet, so calling it again leaves built
  ''' panels alone. HTML panels get a WebBrowser, ImageViewer and MediaPlayer panels a transparent
  ''' frame Panel holding a PictureBox or media player, and KSDataPort panels one control per
  ''' display element. Later code finds these by index: Controls(0) is the browser or frame, and
  ''' display element i is control i-1.
  ''' </summary>
  Public Sub CreatePanels()
    Dim iDisplayElement As Integer
    Dim curPanel As Panel
    Dim elementBorderStyle As BorderStyle
    Dim elementAlignment As ContentAlignment
    Dim objKSDataPortSettings As udtKSDataPortSettings
    Dim CurControl As Control

    ' Every panel built in this call gets the same LastUpdate, so UpdatePanels treats none of them
    ' as due until its interval has passed.
    Dim u As Date = Now
    gNumSystemLabels = 0
    ReDim gSystemLabels(gNumSystemLabels)

    For j = 1 To gNumPanels
      curPanel = gPanels(j)
      curPanel.Name = "Panel" & j
      If curPanel.Controls.Count = 0 Then
        With gPanelSettings(j)
          .LastUpdate = u
          Select Case UCase(.Type)
            Case "HTML"
              Dim browser As New WebBrowser
              browser.ScriptErrorsSuppressed = True
              browser.Left = 0
              browser.Top = 0
              browser.Size = curPanel.ClientSize
              browser.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
              browser.ContextMenu = Nothing
              browser.ContextMenuStrip = gFrmMain.cmsMain
              If Len(gPanelSettings(j).InputFile) > 0 Then
                Try
                  ' GetURL makes names without a colon absolute; text that is still not a valid
                  ' URI makes New Uri throw, which is ignored and leaves the browser blank.
                  browser.Url = New Uri(GetURL(gPanelSettings(j).InputFile))
                Catch
                End Try
              End If
              curPanel.Controls.Add(browser)

            Case "IMAGEVIEWER"

              Dim FrameControl1 As New Panel
              FrameControl1.Location = curPanel.Location
              FrameControl1.Size = curPanel.ClientSize
              FrameControl1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
              FrameControl1.BackColor = Color.Transparent
              FrameControl1.ContextMenuStrip = gFrmMain.cmsMain
              curPanel.Controls.Add(FrameControl1)
              Dim PictureControl1 As New PictureBox
              With PictureControl1
                .Name = CStr(j)
                .Left = 0
                .Top = 0
                .Height = FrameControl1.Height
                .Width = FrameControl1.Width
                .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
                .ContextMenuStrip = gFrmMain.cmsMain
                .BackgroundImageLayout = gImageViewerSettings(gPanelSettings(j).SettingsPtr).Layout
              End With
              FrameControl1.Controls.Add(PictureControl1)
              FrameControl1.Enabled = False
              ' Fills the wildcard file list now; UpdatePanels rebuilds it again before each
              ' refresh.
              LoadInputFileNames(j)

            Case "MEDIAPLAYER"
              Dim frameControl2 As New Panel
              frameControl2.Location = curPanel.Location
              frameControl2.Size = curPanel.ClientSize
              frameControl2.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
              frameControl2.BackColor = Color.Transparent
              frameControl2.ContextMenuStrip = gFrmMain.cmsMain
              curPanel.Controls.Add(frameControl2)

              Dim mediaPlayer As New AxWMPLib.AxWindowsMediaPlayer
              With mediaPlayer
                .Name = CStr(j)
                .Left = 0
                .Top = 0
                .Height = frameControl2.Height + 1
                .Width = frameControl2.Width + 1
                .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
                .ContextMenuStrip = gFrmMain.cmsMain
              End With
              frameControl2.Controls.Add(mediaPlayer)
              frameControl2.Enabled = False
              LoadInputFileNames(j)

            Case "KSDATAPORT"
              If .SettingsPtr > 0 Then
                objKSDataPortSettings = gKSDataPortSettings(.SettingsPtr)
                With objKSDataPortSettings

                  ' Elements are walked from slot 1 and every case below adds exactly one control,
                  ' so element iDisplayElement always lands at control index iDisplayElement-1;
                  ' UpdateKSDataportDisplay and UpdateSystemLabels depend on this mapping.
                  For iDisplayElement = 1 To .NumDisplayElements
                    With .DisplayElements(iDisplayElement)

                      ' These matches are case-sensitive; unknown alignment gives MiddleLeft and
                      ' unknown border text gives no border.
                      Select Case .Alignment
                        Case "Left"
                          elementAlignment = ContentAlignment.MiddleLeft
                        Case "Center"
                          elementAlignment = ContentAlignment.MiddleCenter
                        Case "Right"
                          elementAlignment = ContentAlignment.MiddleRight
                        Case Else
                          elementAlignment = ContentAlignment.MiddleLeft
                      End Select

                      Select Case .BorderStyle
                        Case "FixedSingle", "Single"
                          elementBorderStyle = BorderStyle.FixedSingle
                        Case "Fixed3D", "3D"
                          elementBorderStyle = BorderStyle.Fixed3D
                        Case Else
                          elementBorderStyle = BorderStyle.None
                      End Select

                      Select Case .Type
                        Case "Label"
                          Dim lblElement As New Label
                          lblElement.TextAlign = elementAlignment
                          lblElement.Text = .Text
                          lblElement.BorderStyle = elementBorderStyle
                          curPanel.Controls.Add(lblElement)
                          CurControl = lblElement
                          ' Only DATE, TIME and NOW system fields are registered; Fieldnum records
                          ' the element index so UpdateSystemLabels can reach control Fieldnum-1
                          ' of panel j.
                          If UCase(.FieldSection) = "SYSTEM" Then
                            Select Case UCase(.FieldName)
                              Case "DATE", "TIME", "NOW"
                                gNumSystemLabels = gNumSystemLabels + 1
                                ReDim Preserve gSystemLabels(gNumSystemLabels)
                                gSystemLabels(gNumSystemLabels).PanelNum = j
                                gSystemLabels(gNumSystemLabels).Fieldnum = iDisplayElement
                                gSystemLabels(gNumSystemLabels).FieldName = .FieldName
                                gSystemLabels(gNumSystemLabels).Text = .Text
                            End Select
                          End If

                        Case "ListBox"
                          Dim lstElement As New KSListBox
                          ' A ListBox uses right-to-left layout for Right alignment; no other
                          ' alignment is applied to it.
                          If .Alignment = "Right" Then
                            lstElement.RightToLeft = RightToLeft.Yes
                          Else
                            lstElement.RightToLeft = RightToLeft.No
                          End If
                          lstElement.RowHeightStr = .RowHeightStr
                          lstElement.NumRows = .NumRows
                          If .BackColor.Length > 0 Then
                            lstElement.LineColor = KPCColor(.BackColor)
                          End If
                          If .AltLineColor.Length > 0 Then
                            lstElement.AltLineColor = KPCColor(.AltLineColor)
                          End If
                          curPanel.Controls.Add(lstElement)
                          CurControl = lstElement

                        Case "Image"
                          Dim PictureBoxControl As New PictureBox
                          PictureBoxControl.BorderStyle = elementBorderStyle
                          PictureBoxControl.SizeMode = PictureBoxSizeMode.Zoom
                          curPanel.Controls.Add(PictureBoxControl)
                          CurControl = PictureBoxControl

                        Case Else
                          Dim lblUnsupported As New Label
                          lblUnsupported.Text = "type - " & .Type & " - not supported"
                          lblUnsupported.AutoSize = True
                          curPanel.Controls.Add(lblUnsupported)
                          CurControl = lblUnsupported

                      End Select

                      ' An element without a BackColor becomes transparent over a background image
                      ' so the image shows through; otherwise it keeps the default colour.
                      If .BackColor.Length > 0 Then
                        CurControl.BackColor = KPCColor(.BackColor)
                      ElseIf curPanel.BackgroundImage IsNot Nothing Then
                        CurControl.BackColor = Color.Transparent
                      End If
                      If .ForeColor.Length > 0 Then
                        CurControl.ForeColor = KPCColor(.ForeColor)
                      End If

                    End With
                  Next
                End With
              End If

            Case Else
              ' An unsupported type is reported on every call and gets no controls; UpdatePanels
              ' has no branch for it either.
              MsgBox("Error Creating Panels" & vbCrLf & "Panel type " & gPanelSettings(j).Type & " is not supported.", MsgBoxStyle.Exclamation)
          End Select

        End With
      End If

    Next
  End Sub

  ''' <summary>
  ''' One polling pass. System date and time labels are rewritten first; then each panel whose
  ''' UpdateInterval is non-zero and has elapsed since LastUpdate is refreshed according to its
  ''' type. KSDataPort panels share gCachedFiles and back off while their file is unchanged. Finally
  ''' tmrFileChanges gets an interval derived from the shortest panel interval.
  ''' </summary>
  Public Sub UpdatePanels()
    Dim dFileTimeStamp As Date
    Dim doRestrictionFormula As Boolean = False
    'Update the system numbers and labels that are always on the screen
    UpdateSystemLabels()
    Dim u As Date
    Dim FileName As String
    Dim minInterval As Double = 0
    Dim iCachedFile As Integer
    Dim changedFiles As New List(Of Integer) ' cached files read with a change in this tick
    u = Now

    For j = 1 To gNumPanels
      With gPanelSettings(j)
        If .UpdateInterval <> 0 Then

          'Update any panels that need it
          If (u - .LastUpdate).TotalSeconds > .UpdateInterval Then
            Select Case UCase(.Type)
              Case "HTML"
                ' Relies on the browser being Controls(0), as CreatePanels adds it.
                Dim Browser1 As WebBrowser = gPanels(j).Controls.Item(0)
                Browser1.Refresh(WebBrowserRefreshOption.Completely)
                If gPanelSettings(j).Restriction.MaxTime > 0 Then
                  gPanelSettings(j).Restriction.RestrictionLastUsed = Now
                End If

              Case "IMAGEVIEWER"
                If (.InputFile.Length > 0) Then
                  Dim FrameControl1 As Panel = gPanels(j).Controls.Item(0)
                  Dim PictureControl1 As PictureBox = FrameControl1.Controls.Item(0)
                  Dim doRefresh As Boolean
                  ' The wildcard list is rebuilt on every refresh, so files added to or removed
                  ' from the folder are picked up; GetNextFileName then advances to the next name
                  ' or returns the single file.
                  LoadInputFileNames(j)
                  FileName = GetNextFileName(j)

                  'only reload the file if it modified or different than the last one.
                  doRefresh = False
                  ' Name, write time and length are compared in turn and any difference reloads;
                  ' with several wildcard files the name changes every time, so each refresh loads
                  ' an image, while a single unchanged file is not reloaded.
                  If My.Computer.FileSystem.FileExists(FileName) Then
                    Try
                      With My.Computer.FileSystem.GetFileInfo(FileName)
                        If gPanelSettings(j).LastFileName <> FileName Then
                          doRefresh = True
                        ElseIf gPanelSettings(j).LastFileDate <> .LastWriteTime Then
                          doRefresh = True
                        ElseIf gPanelSettings(j).LastFileLen <> .Length Then
                          doRefresh = True
                        End If

                        If doRefresh = True Then
                          gPanelSettings(j).LastFileName = FileName
                          gPanelSettings(j).LastFileDate = .LastWriteTime
                          gPanelSettings(j).LastFileLen = .Length
                        End If
                      End With
                    Catch ex As Exception
                    End Try
                  End If

                  If doRefresh = True Then
                    PictureControl1.BackgroundImage = LoadPicture(FileName)
                    SetImageViewerSize(j)
                  End If

                  'RestrictionLastUsed has to be updated every time the panel is used, otherwise
                  'the restriction timeouts would switch the panel every time it is checked.
                  If gPanelSettings(j).Restriction.MaxTime > 0 Then
                    gPanelSettings(j).Restriction.RestrictionLastUsed = Now
                  End If
                End If

              Case "MEDIAPLAYER"

                If (.InputFile.Length > 0) Then
                  Dim FrameControl1 As Panel = gPanels(j).Controls.Item(0)
                  Dim mediaPlayer1 As AxWMPLib.AxWindowsMediaPlayer = CType(FrameControl1.Controls.Item(0), AxWMPLib.AxWindowsMediaPlayer)
                  Dim doRefresh As Boolean
                  'If the filename has a '*' or '?' make it a dir statement and use the next in the list
                  LoadInputFileNames(j)
                  FileName = GetNextFileName(j)

                  'only reload the file if it modified or different than the last one.
                  doRefresh = False
                  If My.Computer.FileSystem.FileExists(FileName) Then
                    Try
                      With My.Computer.FileSystem.GetFileInfo(FileName)
                        If gPanelSettings(j).LastFileName <> FileName Then
                          doRefresh = True
                        ElseIf gPanelSettings(j).LastFileDate <> .LastWriteTime Then
                          doRefresh = True
                        ElseIf gPanelSettings(j).LastFileLen <> .Length Then
                          doRefresh = True
                        End If

                        If doRefresh = True Then
                          gPanelSettings(j).LastFileName = FileName
                          gPanelSettings(j).LastFileDate = .LastWriteTime
                          gPanelSettings(j).LastFileLen = .Length
                        End If
                      End With
                    Catch ex As Exception
                    End Try
                  End If

                  If doRefresh = True Then
                    Try
                      ' Setting URL on the player can throw for a bad file; the error is ignored
                      ' and the frame is still resized.
                      mediaPlayer1.URL = FileName
                    Catch
                    End Try
                    SetMediaPlayerSize(j)
                  End If

                  'RestrictionLastUsed has to be updated every time the panel is used, otherwise
                  'the restriction timeouts would switch the panel every time it is checked.
                  If gPanelSettings(j).Restriction.MaxTime > 0 Then
                    gPanelSettings(j).Restriction.RestrictionLastUsed = Now
                  End If
                End If

              Case "KSDATAPORT"
                ' Back-off with MaxUpdateInterval 1: unchanged checks move the interval to 0.02,
                ' 0.04 and so on up to 0.64 s, then 1.28 is cut to 1 and stays there until a
                ' change resets it to 0.01.
                If .UpdateInterval < .MaxUpdateInterval Then
                  .UpdateInterval = .UpdateInterval * 2
                End If
                If .UpdateInterval > .MaxUpdateInterval Then
                  .UpdateInterval = .MaxUpdateInterval
                End If
                If .InputFile.Length > 0 Then

                  iCachedFile = 0
                  Dim bFoundNotSeen As Boolean = False
                  ' Linear search by exact, case-sensitive file name, so two spellings of one file
                  ' get separate cache entries.
                  For k = 1 To gNumCachedFiles
                    If gCachedFiles(k).FileName = .InputFile Then
                      iCachedFile = k
                      Exit For
                    End If
                  Next
                  ' Another panel on the same file may have read the change earlier in this tick.
                  doRestrictionFormula = changedFiles.Contains(iCachedFile)

                  ' A new entry starts with LastTimeStamp ksDate0, which marks it as not read yet.
                  If iCachedFile = 0 Then
                    gNumCachedFiles = gNumCachedFiles + 1
                    ReDim Preserve gCachedFiles(gNumCachedFiles)
                    iCachedFile = gNumCachedFiles
                    gCachedFiles(iCachedFile).FileName = .InputFile
                    gCachedFiles(iCachedFile).LastTimeStamp = ksDate0
                  End If

                  If My.Computer.FileSystem.FileExists(.InputFile) Then
                    Try
                      With My.Computer.FileSystem.GetFileInfo(gPanelSettings(j).InputFile)
                        ' The Archive attribute serves as the changed flag, because Windows sets
                        ' it when the file is written. It is cleared before reading, so a write
                        ' during the read sets it again and is seen on the next tick. Where no
                        ' file carries it (Linux), a write time other than the cached one does.
                        dFileTimeStamp = .LastWriteTime
                        If (.Attributes And IO.FileAttributes.Archive) <> 0 OrElse dFileTimeStamp <> gCachedFiles(iCachedFile).LastTimeStamp Then
                          .Attributes = .Attributes And Not IO.FileAttributes.Archive
                          Try
                            gCachedFiles(iCachedFile).FileText = My.Computer.FileSystem.ReadAllText(gCachedFiles(iCachedFile).FileName)
                            ' The first read of a cache entry is not treated as a change:
                            ' bFoundNotSeen is set instead, so the display is not filled from it,
                            ' but the restriction action below puts the panel into its
                            ' formula-false state.
                            If gCachedFiles(iCachedFile).LastTimeStamp <> ksDate0 Then
                              doRestrictionFormula = True
                              ' Recording the index lets later panels in this same pass see the
                              ' change, because the Archive attribute has already been cleared.
                              changedFiles.Add(iCachedFile)
                            Else
                              bFoundNotSeen = True
                            End If
                            If (u - gCachedFiles(iCachedFile).LastTimeChecked).TotalSeconds > 1 Then
                              gCachedFiles(iCachedFile).LastTimeStamp = dFileTimeStamp
                            End If
                          Catch Ex As Exception
                          End Try
                        End If
                      End With
                    Catch Ex As Exception
                    End Try
                  Else
                    ' A missing file counts as a change with empty text, so the display is cleared
                    ' and the restriction formula is evaluated with every field blank.
                    gCachedFiles(iCachedFile).FileText = ""
                    doRestrictionFormula = True
                  End If

                  If doRestrictionFormula = True Then
                    UpdateKSDataportDisplay(j, gCachedFiles(iCachedFile).FileText)
                    ' A change resets polling to the fastest rate, a hundredth of the maximum.
                    .UpdateInterval = .MaxUpdateInterval / 100
                  Else
                    If bFoundNotSeen = False Then
                      With gPanelSettings(j)
                        ' Timeouts without a file change: once the minimum display time started in
                        ' UpdateKSDataportDisplay has run out, or MaxTime seconds have passed
                        ' since the panel was last marked used, the panel is switched below.
                        ' Example: MinTime 10, formula false 4 s after it was last true, keeps the
                        ' panel; an unchanged check at 11 s switches it.
                        If .Restriction.RestrictionLastUsed <> ksDate0 Then
                          Dim sec As Double = (Now - .Restriction.RestrictionLastUsed).TotalSeconds
                          If .Restriction.MinTimeInUse AndAlso (sec > .Restriction.MinTime) Then
                            bFoundNotSeen = True
                          End If
                          If bFoundNotSeen = False Then
                            If .Restriction.MaxTime > 0 Then
                              If sec > .Restriction.MaxTime Then
                                bFoundNotSeen = True
                              End If
                            End If
                          End If
                        End If

                      End With
                    End If
                    If bFoundNotSeen = True Then
                      ' Hide makes the panel visible and Show hides it, the same visibility
                      ' UpdateKSDataportDisplay sets when its formula is false.
                      Select Case gPanelSettings(j).Restriction.Action
                        Case "Hide"
                          gPanels(j).Visible = True
                        Case "Show"
                          gPanels(j).Visible = False
                      End Select
                    End If
                  End If

                End If
            End Select
            ' Only panels that were due get a new LastUpdate, so each panel keeps its own
            ' schedule.
            .LastUpdate = u
          End If

          'Get the panel with the shortest update interval so we can set the minimum timer interval
          If minInterval = 0 OrElse .UpdateInterval < minInterval Then
            minInterval = .UpdateInterval
          End If
        End If
      End With
    Next
    If minInterval > 0 Then
      ' Half the shortest interval minus 3 ms, at least 1 ms: 0.01 s gives 2 ms and 1 s gives 497
      ' ms. When no panel has a non-zero interval the timer keeps its old interval.
      gFrmMain.tmrFileChanges.Interval = Math.Max(1, CInt(minInterval * 1000 / 2) - 3)
    End If

  End Sub

  ''' <summary>
  ''' Writes the current date and time into every registered label. An empty Text gives the default
  ''' format for the field; otherwise Text is the pattern passed to Format.
  ''' </summary>
  Public Sub UpdateSystemLabels()
    Dim FieldName As String
    Dim text As String
    Dim objPanel As Panel
    For i = 1 To gNumSystemLabels
      With gSystemLabels(i)
        FieldName = UCase(.FieldName)
        Select Case FieldName
          Case "NOW"
            text = .Text
            If text.Length > 0 Then
              ' Apostrophes are swapped for Chr(1) before formatting and restored afterwards, so
              ' Format does not take them as quote marks around literal text.
              text = Replace(text, "'", Chr(1))
              text = Format(Date.Now, text)
              text = Replace(text, Chr(1), "'")
            Else
              text = Date.Now.ToString
            End If
          Case "DATE"
            text = .Text
            If text.Length > 0 Then
              text = Replace(text, "'", Chr(1))
              text = Format(Date.Now, text)
              text = Replace(text, Chr(1), "'")
            Else
              text = Date.Now.ToLongDateString
            End If
          Case "TIME"
            text = .Text
            If text.Length > 0 Then
              text = Replace(text, "'", Chr(1))
              text = Format(Date.Now, text)
              text = Replace(text, Chr(1), "'")
            Else
              text = Date.Now.ToLongTimeString
            End If
          Case Else
            text = .FieldName
        End Select

        ' Entries whose panel index is out of range or whose control index passes the control
        ' count are skipped.
        If (.PanelNum > 0) And (.PanelNum <= gNumPanels) Then
          objPanel = gPanels(.PanelNum)
          If .Fieldnum <= objPanel.Controls.Count Then
            objPanel.Controls.Item(.Fieldnum - 1).Text = text
          End If
        End If
      End With
    Next
  End Sub

  ''' <summary>
  ''' Fits the frame Panel at Controls(0) to the panel's client area, inset on every side by
  ''' BorderWidth when the panel's own border was removed for a ThinLine; a 200x100 client with
  ''' width 3 gives a frame at 3,3 sized 194x94. The static bBusy flag makes a call made while one
  ''' is running return at once.
  ''' </summary>
  Public Sub SetImageViewerSize(ByVal PanelNum As Integer)
    Static bBusy As Boolean

    If bBusy = True Then Exit Sub
    bBusy = True

    Dim i As Integer
    Dim r As Rectangle = gPanels(PanelNum).ClientRectangle
    If (gPanels(PanelNum).BorderStyle = BorderStyle.None) And (gPanelSettings(PanelNum).BorderStyle = enBorderStyle.ThinLine) Then
      i = gPanelSettings(PanelNum).BorderWidth
      If i <> 0 Then
        r.Inflate(-i, -i)
      End If
    End If

    'make the inside frame control the size of the outside panel
    Dim FrameControl1 As Panel = gPanels(PanelNum).Controls.Item(0)
    Dim PictureControl1 As PictureBox = FrameControl1.Controls.Item(0)

    FrameControl1.Left = r.Left
    FrameControl1.Top = r.Top
    FrameControl1.Width = r.Width
    FrameControl1.Height = r.Height

    bBusy = False

  End Sub

  ''' <summary>
  ''' Alignment 0 fills the inset client area as SetImageViewerSize does. Other alignments keep the
  ''' media's aspect ratio: narrower media gets the full height and is placed left, centered (2) or
  ''' right (4); wider media gets the full width and is centered vertically. bBusy blocks nested
  ''' calls, which matters because DoEvents below can run other handlers.
  ''' </summary>
  Public Sub SetMediaPlayerSize(ByVal PanelNum As Integer)

    Static bBusy As Boolean
    If bBusy = True Then Exit Sub
    bBusy = True

    Dim i As Integer
    Dim alignment As Integer
    Dim maxAspect As Double
    Dim imageAspect As Double
    Dim t As Date
    Dim s As TimeSpan

    Dim r As Rectangle = gPanels(PanelNum).ClientRectangle
    If (gPanels(PanelNum).BorderStyle = BorderStyle.None) And (gPanelSettings(PanelNum).BorderStyle = enBorderStyle.ThinLine) Then
      i = gPanelSettings(PanelNum).BorderWidth
      If i <> 0 Then
        r.Inflate(-i, -i)
      End If
    End If

    'make the inside frame control the size of the outside panel
    alignment = gMediaPlayerSettings(gPanelSettings(PanelNum).SettingsPtr).Alignment

    Dim FrameControl1 As Panel = gPanels(PanelNum).Controls.Item(0)
    If alignment = 0 Then
      FrameControl1.Left = r.Left
      FrameControl1.Top = r.Top
      FrameControl1.Width = r.Width
      FrameControl1.Height = r.Height

    Else

      Dim mediaplayer1 As AxWMPLib.AxWindowsMediaPlayer = FrameControl1.Controls.Item(0)

      maxAspect = CDbl(r.Width) / CDbl(r.Height)

      'wait for the media to load, but not too long
      t = Now
      ' Waits while the player is transitioning so the media size can be read; the loop ends once
      ' the elapsed Seconds component exceeds 2, after about three seconds.
      While mediaplayer1.playState = WMPLib.WMPPlayState.wmppsTransitioning

        'while we're waiting, do stuff from the UI thread so we don't lock the UI down
        My.Application.DoEvents()

        s = Now - t
        If s.Seconds > 2 Then
          Exit While
        End If
      End While

      With mediaplayer1.currentMedia

        ' A zero source height is treated as matching the panel's aspect, so the frame fills the
        ' area.
        If .imageSourceHeight <> 0 Then
          imageAspect = CDbl(.imageSourceWidth) / CDbl(.imageSourceHeight)
        Else
          imageAspect = maxAspect
        End If

      End With

      If maxAspect = imageAspect Then
        FrameControl1.Width = r.Width
        FrameControl1.Height = r.Height
        FrameControl1.Left = r.Left
        FrameControl1.Top = r.Top

      Else

        ' Example with an 800x400 area (aspect 2) and 640x480 media (aspect 1.33): height 400,
        ' width CInt(400*1.333)=533, and Left 133 when centered or 267 when right-aligned.
        If maxAspect > imageAspect Then
          'this means the image is narrower than the panel
          'so the height of the image must be that of the panel
          FrameControl1.Height = r.Height
          FrameControl1.Width = CInt(FrameControl1.Height * imageAspect)
          FrameControl1.Top = r.Top
          If alignment = 2 Then
            FrameControl1.Left = (r.Width - FrameControl1.Width) \ 2
          ElseIf alignment = 4 Then
            FrameControl1.Left = r.Width - FrameControl1.Width
          Else
            FrameControl1.Left = r.Left
          End If
        Else
          'this means the image is wider than the panel
          'so the width of the image must be that of the panel
          FrameControl1.Left = r.Left
          FrameControl1.Width = r.Width
          FrameControl1.Height = CInt(FrameControl1.Width / imageAspect)
          FrameControl1.Top = (r.Height - FrameControl1.Height) \ 2
        End If
      End If

    End If

    bBusy = False

  End Sub

  ''' <summary>
  ''' Evaluates the token string built by ParseKSDataportFormula. Tokens are separated by Chr(30).
  ''' A token starting with Chr(1) to Chr(ksNumOps) is an operator code, Chr(27) in front marks a
  ''' text operand, and anything else is a number. Operands are combined strictly left to right as
  ''' they arrive, with no operator precedence.
  ''' </summary>
  Public Function CalcFormula(ByVal sFormula As String) As String
    Dim chTest As String
    Dim chOp As String
    Dim sOp As String
    Dim sLeftMarker As String
    Dim sOperand As String
    Dim s1 As String
    Dim lPos2 As Integer

    Dim strValue As String

    strValue = sFormula

    sOp = ""
    sLeftMarker = ""
    s1 = ""

    ' Walks tokens of the form Chr(30) plus text. For [Header,Qty]*2+1 with Qty=4 the tokens are
    ' 4, code 11, 2, code 13, 1; s1 becomes 4, then 8, then 9, each numeric result prefixed by
    ' Chr(31), so Chr(31) & "9" is returned.
    Do While strValue.Length > 1

      'extract the next token off the string
      chTest = strValue.Substring(0, 1)

      ' The next token starts at the following Chr(30), and the last token runs to the end; text
      ' ahead of the first separator does not begin with Chr(30) and is not evaluated.
      lPos2 = strValue.IndexOf(Chr(30), 1)
      If lPos2 > 1 Then
        sOperand = strValue.Substring(1, lPos2 - 1)
        strValue = strValue.Substring(lPos2)
      Else
        sOperand = strValue.Substring(1)
        strValue = ""
      End If

      If (chTest = Chr(30)) And (sOperand.Length > 0) Then
        chOp = ""
        chTest = sOperand.Substring(0, 1)

        ' Codes 1 to ksNumOps are operators. The other control characters (0 for an empty group,
        ' 27, 31) are type markers and are handled below.
        If chTest >= Chr(1) AndAlso chTest <= Chr(ksNumOps) Then
          'we found an operator so get the operator string out of the operator table
          sOp = ksOperators.Substring(2 * (Asc(chTest) - 1), 2).TrimEnd()
        ElseIf sOperand.Length > 0 Then

          'a control character in front of the operand marks its type.
          'If it is there remove it from the beginning of sOperand.
          If chTest < " " Then
            ' Chr(27) marks quoted or brace text, Chr(31) a computed result and Chr(0) a group
            ' that gave nothing; the marker moves into chOp and is removed from the operand.
            chOp = chTest
            sOperand = sOperand.Substring(1)
          End If

          If s1.Length > 0 Then

            If chOp = "" Then

              ' An unmarked right operand whose first character cannot start a number, such as a
              ' field value abc, becomes text. The left operand gets no such test, so unquoted
              ' text on the left is compared numerically unless the right side is text.
              If sOperand.Length > 0 AndAlso InStr("-.0123456789", sOperand.Substring(0, 1)) = 0 Then

                'the first character isn't a part of a number: interpret this as a string
                chOp = Chr(27)

              End If

            End If

            ' The previous result carries a type marker; it is dropped so that results chain left to
            ' right.
            If s1.Substring(0, 1) < " " Then s1 = s1.Substring(1)

            'if either operand is marked as text, treat the operator as a string operator.
            If (chOp = Chr(27)) Or (sLeftMarker = Chr(27)) Then

              ' sLeftMarker remembers whether the left operand was text, so one text side makes the
              ' whole operation textual.
              Select Case sOp
                ' With a text left side and no operator the tokens also concatenate: "Total:
                ' "[Header,Total] with Total=12.50 yields Chr(27) & "Total: 12.50".
                Case "+", ""
                  'text/string concatenation
                  s1 = s1 & sOperand
                  sLeftMarker = Chr(27)
                  s1 = Chr(27) & s1

                Case Else
                  ' String = is case-sensitive while the ordering tests compare upper-cased text;
                  ' each yields 1 or 0.
                  Select Case sOp
                    Case "="
                      'string equals
                      If s1 = sOperand Then
                        s1 = "1"
                      Else
                        s1 = "0"
                      End If

                    Case ">"
                      'string Greater Than
                      If (s1.ToUpper > sOperand.ToUpper) Then
                        s1 = "1"
                      Else
                        s1 = "0"
                      End If

                    Case "<"
                      'string Less Than
                      If (s1.ToUpper < sOperand.ToUpper) Then
                        s1 = "1"
                      Else
                        s1 = "0"
                      End If

                    Case ">="
                      'string Greater Than Or Equal To
                      If (s1.ToUpper >= sOperand.ToUpper) Then
                        s1 = "1"
                      Else
                        s1 = "0"
                      End If

                    Case "<="
                      'string Less Than Or Equal To
                      If (s1.ToUpper <= sOperand.ToUpper) Then
                        s1 = "1"
                      Else
                        s1 = "0"
                      End If
                  End Select
                  ' sLeftMarker keeps Chr(27) after a comparison, so any further operator in the
                  ' chain is still applied as text.
                  s1 = Chr(31) & s1
              End Select

            Else

              'go through the numerical operators
              Select Case sOp
                Case "+"
                  ' The Decimal result is stored in the string s1 by implicit conversion and
                  ' parsed again with KPCDec at the next operator; text that does not parse counts
                  ' as 0.
                  s1 = KPCDec(s1) + KPCDec(sOperand)

                Case "-"
                  s1 = KPCDec(s1) - KPCDec(sOperand)

                Case "*"
                  s1 = KPCDec(s1) * KPCDec(sOperand)

                Case "/"
                  ' Divide gives 0 for a zero divisor instead of failing.
                  s1 = Divide(KPCDec(s1), KPCDec(sOperand))

                Case "="
                  If KPCDec(s1) = KPCDec(sOperand) Then
                    s1 = "1"
                  Else
                    s1 = "0"
                  End If

                Case ">"
                  If KPCDec(s1) > KPCDec(sOperand) Then
                    s1 = "1"
                  Else
                    s1 = "0"
                  End If

                Case "<"
                  If KPCDec(s1) < KPCDec(sOperand) Then
                    s1 = "1"
                  Else
                    s1 = "0"
                  End If

                Case ">="
                  If KPCDec(s1) >= KPCDec(sOperand) Then
                    s1 = "1"
                  Else
                    s1 = "0"
                  End If

                Case "<="
                  If KPCDec(s1) <= KPCDec(sOperand) Then
                    s1 = "1"
                  Else
                    s1 = "0"
                  End If

                ' && and || are bitwise And and Or on Long values followed by a non-zero test, so
                ' 2 && 1 gives 0 while 2 && 3 gives 1.
                Case "&&"
                  'and
                  If (KPCLng(s1) And KPCLng(sOperand)) <> 0 Then
                    s1 = "1"
                  Else
                    s1 = "0"
                  End If

                Case "||"
                  'or
                  If (KPCLng(s1) Or KPCLng(sOperand)) <> 0 Then
                    s1 = "1"
                  Else
                    s1 = "0"
                  End If

              End Select
              ' The Chr(31) prefix is stripped again at the next operator, and callers remove
              ' leading control characters from the final result.
              s1 = Chr(31) & s1
            End If

          Else

            ' First operand: it is stored as it is, and its type marker (empty or Chr(27)) is kept
            ' in sLeftMarker.
            s1 = sOperand
            sLeftMarker = chOp

          End If 's1.length > 0

        End If
      End If

    Loop ' While Len(strValue) > 1
    ' Brace codes left in the final text are expanded last, so {65} becomes Chr(65).
    s1 = ParseAsciiCodes(s1)
    Return s1
  End Function

  ''' <summary>
  ''' Replaces each brace group of one to three characters with the character of that code, so
  ''' A{66}C becomes "A" &amp; Chr(66) &amp; "C". Groups with no closing brace, empty braces or more
  ''' than three characters stay as they are; a non-numeric group such as {ab} gives Chr(0) because
  ''' KPCInt returns 0.
  ''' </summary>
  Public Function ParseAsciiCodes(ByVal sText As String) As String
    Dim ChrNum, i, i2, iLen As Integer
    Dim strValue As String

    strValue = sText
    If strValue.Length = 0 Then
      Return strValue
    End If
    If strValue.Length > 0 Then
      i = 1
      Do While i < strValue.Length
        i = InStr(i, strValue, "{")
        If i = 0 Then
          'no more fields
          Exit Do
        End If
        i2 = InStr(i, strValue, "}")
        iLen = i2 - i - 1
        If (iLen >= 1) And (iLen <= 3) Then
          ' i is the 1-based position of "{", which as a 0-based index is the first character
          ' inside the braces; Substring(i2) likewise starts just after "}".
          ChrNum = KPCInt(strValue.Substring(i, iLen))
          strValue = strValue.Substring(0, i - 1) & Chr(ChrNum) & strValue.Substring(i2, strValue.Length - i2)
        End If
        ' Scanning resumes one place on, so an inserted "{" is not taken as the start of a new
        ' group.
        i = i + 1
      Loop
    End If
    Return strValue
  End Function

  ''' <summary>
  ''' Tokenizes sFormula against the given data texts and evaluates the tokens;
  ''' ParseKSDataportFormula also calls it recursively for parenthesized groups.
  ''' </summary>
  Public Function CalcKSDataportFormula(ByRef FileText As String, ByRef HeaderSectionText As String, _
          ByRef LineItemSectionText As String, ByVal sFormula As String) As String
    Return CalcFormula(ParseKSDataportFormula(FileText, HeaderSectionText, LineItemSectionText, sFormula))
  End Function

  ''' <summary>
  ''' Turns a formula into the Chr(30)-separated token string that CalcFormula reads. Field
  ''' references, quoted text, brace codes and parenthesized groups become operand tokens, operator
  ''' text becomes a token holding its operator code, and other characters are appended as literal
  ''' operand text. Field values come from HeaderSectionText, LineItemSectionText or FileText,
  ''' depending on the section named in the reference.
  ''' </summary>
  Public Function ParseKSDataportFormula(ByRef FileText As String, ByRef HeaderSectionText As String, _
                                          ByVal LineItemSectionText As String, ByVal sFormula As String) As String
    Dim chTest As String
    Const strQuote As String = """"
    Dim sSectionName As String
    Dim sDimsStr As String
    Dim sDimsStr1 As String
    Dim sDimsStr2 As String
    Dim sDimsStr3 As String
    Dim lDim As Integer
    Dim sSectionText As String
    Dim sTemp As String
    Dim lPos1 As Integer

    Dim iLastOp As Integer
    Dim iOp As Integer

    Dim strValue As String
    strValue = ""

    sTemp = RTrim(sFormula)
    Do While sTemp.Length > 0
      'extract the next character off the string
      chTest = sTemp.Substring(0, 1)

      ' A reference has the form [Section, Field, Width, R]; Width and R are optional.
      If chTest = "[" Then
        'it is a field name
        sSectionName = ""
        sDimsStr = ""
        sDimsStr1 = ""
        sDimsStr2 = ""
        sDimsStr3 = ""
        sDimsStr = sTemp.Substring(1, sTemp.IndexOf("]") - 1)
        lDim = sDimsStr.IndexOf(",")
        If lDim > 0 Then
          sSectionName = Trim(sDimsStr.Substring(0, lDim))
          sDimsStr1 = Trim(sDimsStr.Substring(lDim + 1))
          lDim = sDimsStr1.IndexOf(",")
          If lDim > 0 Then
            sDimsStr2 = Trim(sDimsStr1.Substring(lDim + 1))
            sDimsStr1 = Trim(sDimsStr1.Substring(0, lDim))
            lDim = sDimsStr2.IndexOf(",")
            If lDim > 0 Then
              sDimsStr3 = Trim(sDimsStr2.Substring(lDim + 1))
              sDimsStr2 = Trim(sDimsStr2.Substring(0, lDim))
            End If
          End If
        End If

        ' Section names are case-sensitive. Header and LineItem read from the passed section
        ' texts, an empty LineItem text falls through to the whole file, and any other section
        ' name searches all of FileText for the field.
        If sSectionName = "Header" Then
          sSectionText = GetIniText(HeaderSectionText, sDimsStr1)
        ElseIf sSectionName = "LineItem" And LineItemSectionText.Length > 0 Then
          sSectionText = GetIniText(LineItemSectionText, sDimsStr1)
        ElseIf sSectionName = "CurrentLineItem" Then
          'sDimsStr1 is the field name
          'get the number of line items
          sSectionText = GetIniText(FileText, "NumLines")
          If sSectionText.Length > 0 Then
            Dim iNumLines As Integer = KPCInt(sSectionText)
            sSectionText = GetIniText(FileText, "CurrentLineNum")
            If sSectionText.Length > 0 Then
              Dim iCurrentLine As Integer = KPCInt(sSectionText)
              If iCurrentLine > iNumLines Then
                iCurrentLine = iNumLines
              End If
              Dim sSectionText2 As String = GetIniSection(FileText, "LineItem" & iCurrentLine)
              If sSectionText2.Length > 0 Then
                sSectionText = GetIniText(sSectionText2, sDimsStr1)
              End If
            End If
          End If
        Else
          sSectionText = GetIniText(FileText, sDimsStr1)
        End If
        ' Width pads or cuts the value: with width 8, 12.50 becomes "12.50   ", or "   12.50" with
        ' R; with width 4 and R, 123456 becomes 3456.
        If sDimsStr2.Length > 0 Then
          lDim = KPCInt(sDimsStr2)
          Select Case sDimsStr3
            Case "R"
              If sSectionText.Length > lDim Then
                sSectionText = sSectionText.Substring(sSectionText.Length - lDim, lDim)
              Else
                sSectionText = sSectionText.PadLeft(KPCInt(sDimsStr2))
              End If
            Case Else
              If sSectionText.Length > lDim Then
                sSectionText = sSectionText.Substring(0, lDim)
              Else
                sSectionText = sSectionText.PadRight(lDim)
              End If
          End Select
        End If
        ' An empty value becomes one space so the token is never empty; CalcFormula skips empty
        ' tokens.
        If sSectionText.Length = 0 Then
          sSectionText = " "
        End If

        strValue = strValue & Chr(30) & sSectionText
        ' Skips the "[", the reference text and the "]".
        sTemp = sTemp.Substring(sDimsStr.Length + 2)

      ElseIf (chTest = strQuote) And (sTemp.Length > 1) Then
        'double quote is used to delineate the start and end of a string.
        'the 2nd double quote ends the string and can not be in the string.
        lPos1 = InStr(2, sTemp, strQuote)
        If lPos1 > 0 Then
          sSectionText = Mid(sTemp, 2, lPos1 - 2)
          ' Chr(27) makes CalcFormula treat the value as text even when it looks like a number, so
          ' "12" compares as a string.
          strValue = strValue & Chr(30) & Chr(27) & sSectionText
        End If
        If sTemp.Length > lPos1 Then
          sTemp = sTemp.Substring(lPos1)
        Else
          sTemp = ""
        End If
      ElseIf (chTest = "{") And (sTemp.Length > 1) Then
        '{} encloses ascii characters.  The encoded number is between the {}
        lPos1 = InStr(2, sTemp, "}")
        If lPos1 > 0 Then
          ' Only the first brace group is taken per token; it is expanded by ParseAsciiCodes and
          ' marked as text.
          sSectionText = ParseAsciiCodes(Mid(sTemp, 1, lPos1))
          strValue = strValue & Chr(30) & Chr(27) & sSectionText
        End If
        If sTemp.Length > lPos1 Then
          sTemp = sTemp.Substring(lPos1)
        Else
          sTemp = ""
        End If
      ElseIf (chTest = "(") And (sTemp.Length > 1) Then
        '( ) encloses a subformula to solve before going on with the larger one

        'match the first ) with the first (
        lPos1 = InStr(2, sTemp, ")")
        ' The first ) after the ( closes the group, so (a+(b)) passes a+(b to the recursive call;
        ' () has nothing between the parentheses and adds no token.
        If lPos1 > 2 Then
          sSectionText = CalcKSDataportFormula(FileText, HeaderSectionText, _
                LineItemSectionText, Mid(sTemp, 2, lPos1 - 2))
          ' A group that evaluates to nothing becomes Chr(0), which CalcFormula reads as an empty
          ' operand.
          If sSectionText.Length = 0 Then sSectionText = Chr(0)
          strValue = strValue & Chr(30) & sSectionText
        End If
        If sTemp.Length > lPos1 Then
          sTemp = sTemp.Substring(lPos1)
        Else
          sTemp = ""
        End If
      ElseIf (chTest > " ") Then
        'look the character up in the operator table, first as a two character operator
        iOp = 0
        ' Two-character operators are tried first so >= is not read as > followed by =; a match at
        ' index i gives code 1 + i \ 2, so >= at 36 gives 19 and + at 24 gives 13.
        If sTemp.Length >= 2 Then
          sSectionText = sTemp.Substring(0, 2)
          iOp = ksOperators.IndexOf(sSectionText)
          If iOp < 0 Then
            iOp = 0
          Else
            iOp = 1 + (iOp \ 2)
          End If
        End If

        If iOp > 0 Then
          sTemp = sTemp.Substring(2)
        Else
          sSectionText = chTest & " "
          iOp = ksOperators.IndexOf(sSectionText)
          If iOp < 0 Then
            iOp = 0
          Else
            iOp = 1 + (iOp \ 2)
          End If
          If iOp > 0 Then
            sTemp = sTemp.Substring(1)
          End If
        End If

        If iOp > 0 Then
          strValue = strValue & Chr(30) & Chr(iOp)
          iLastOp = iOp
        Else
          ' The first operand character after an operator starts a new token and the following
          ' ones are appended to it, so 125 stays one token; before any operator, characters are
          ' appended to the current text without a separator.
          If iLastOp > 0 Then
            strValue = strValue & Chr(30) & chTest
            iLastOp = 0
          Else
            strValue = strValue & chTest
          End If
          sTemp = sTemp.Substring(1)
        End If
      Else
        'spaces and control characters are not handled so just keep the original character.
        strValue = strValue & chTest
        sTemp = sTemp.Substring(1)
      End If

    Loop
    Return strValue
  End Function

  ''' <summary>
  ''' Refreshes one KSDataPort panel from FileText, the text of its data file. It may switch to
  ''' trial mode from the serial and license info in the file, then evaluates the restriction
  ''' formula to show or hide the panel, and, if the panel is visible, fills each display element's
  ''' control from the header, line items, payment loops or variables, writing element i to control
  ''' i-1.
  ''' </summary>
  Public Sub UpdateKSDataportDisplay(ByVal PanelNum As Integer, ByRef FileText As String)
    Dim iSettingsPtr As Integer
    Dim text As String
    Dim fName As String
    Dim objDisplayElement As udtDisplayElementSettings
    Dim iLineItem As Integer
    Dim lpos As Integer
    Dim HeaderText As String
    Dim LineItemText As String
    Dim iTestNum As Integer
    Dim iStart As Integer
    Dim iEnd As Integer
    Dim objPanel As Panel
    Dim objKSDataPortSettings As udtKSDataPortSettings
    Dim doMask As Boolean

    iSettingsPtr = gPanelSettings(PanelNum).SettingsPtr
    ' A panel with no KSDataPort entry (SettingsPtr 0) or an out-of-range pointer is skipped.
    If (iSettingsPtr < 1) Or (iSettingsPtr > UBound(gKSDataPortSettings)) Then Exit Sub
    objPanel = gPanels(PanelNum)
    objKSDataPortSettings = gKSDataPortSettings(iSettingsPtr)

    'license check
    'this check only exists to force you to run with Keystroke
    If gTrial = False Then

      'find out if this is the right .ksLic file.
      'the serial number is in the text before the [Header] section.
      lpos = InStr(FileText, "[Header]")
      ' The serial check runs only when text precedes [Header]; the first two characters of
      ' SerialNumber are skipped before comparing with gKSSerialNumber. A mismatch, or a LicInfo
      ' without H, sets gTrial, and nothing in this routine sets it back to False.
      If lpos > 1 Then
        HeaderText = Left(FileText, lpos - 1)
        text = GetIniText(HeaderText, "SerialNumber")
        If Len(text) > 2 Then
          iTestNum = KPCInt(Mid(text, 3))
          If gKSSerialNumber = iTestNum Then
            'make sure the license is still valid.  If LICINFO has an H bit the license is
            ' good for run time
            text = GetIniText(HeaderText, "LicInfo")
            If Len(text) > 0 Then
              If InStr(text, "H", CompareMethod.Text) <= 0 Then
                gTrial = True
              End If
            End If
          Else
            gTrial = True
          End If
          If gTrial Then
            'add the trial message control if it isn't there already
            If gFrmTrialMessage Is Nothing Then
              gFrmTrialMessage = New FrmTrialMessage
            End If
            gFrmMain.tmrTrialMessage.Enabled = True

          End If
        End If
      End If

    End If

    'Evaluate the restrictions and show or hide the panel as required if the file changed
    HeaderText = GetIniSection(FileText, "Header")
    If gPanelSettings(PanelNum).Restriction.Formula.Length > 0 Then

      'get the expression
      text = CalcKSDataportFormula(FileText, HeaderText, "", gPanelSettings(PanelNum).Restriction.Formula)
      ' Leading control characters, such as the Chr(31) result marker, are stripped before the
      ' test.
      Do While text.Length > 0
        If Left(text, 1) >= " " Then
          Exit Do
        End If
        If text.Length > 1 Then
          text = Mid(text, 2)
        Else
          text = ""
        End If
      Loop

      ' String comparison with "0": "1" or any text starting above "0" masks, while "0", "" and
      ' "-1" do not, because "-" sorts before "0".
      doMask = (text > "0")
    Else
      doMask = True
    End If

    'Set the timeout time smaller if necessary
    gPanelSettings(PanelNum).Restriction.MinTimeInUse = False
    ' While the formula holds, RestrictionLastUsed is stamped with Now. When it turns false with
    ' MinTime set, the panel keeps its state until MinTime seconds have passed since the last true
    ' result, and MinTimeInUse lets UpdatePanels finish the switch on a later unchanged check.
    ' After that, ksDate0 stops the UpdatePanels timeouts.
    If doMask Then
      gPanelSettings(PanelNum).Restriction.RestrictionLastUsed = Now
    ElseIf gPanelSettings(PanelNum).Restriction.MinTime > 0 Then
      'panel is not supposed to be shown so check if the minimum display time is over
      If (Now - gPanelSettings(PanelNum).Restriction.RestrictionLastUsed).TotalSeconds < gPanelSettings(PanelNum).Restriction.MinTime Then
        gPanelSettings(PanelNum).Restriction.MinTimeInUse = True
        Exit Sub
      Else
        gPanelSettings(PanelNum).Restriction.RestrictionLastUsed = ksDate0
      End If
    End If

    ' Hide hides the panel while the formula holds and Show shows it; any other Action leaves
    ' visibility as it is.
    Select Case gPanelSettings(PanelNum).Restriction.Action
      Case "Hide"
        If doMask Then
          objPanel.Visible = False
        Else
          objPanel.Visible = True
        End If
      Case "Show"
        If doMask Then
          objPanel.Visible = True
        Else
          objPanel.Visible = False
        End If
    End Select
    If objKSDataPortSettings.NumDisplayElements <= 0 Then
      Exit Sub
    End If

    'don't load the images if we are not displaying the panel
    If objPanel.Visible = False Then Exit Sub
    ' Controls of a hidden panel are not refilled, so a panel shown later by an UpdatePanels
    ' timeout keeps its old contents until the next file change.
    For iDisplayElement = 1 To objKSDataPortSettings.NumDisplayElements
      objDisplayElement = objKSDataPortSettings.DisplayElements(iDisplayElement)
      ' Elements with no FieldName are static and never rewritten here.
      If objDisplayElement.FieldName.Length > 0 Then
        Select Case UCase(objDisplayElement.Type)
          Case "LABEL", "IMAGE"
            Select Case UCase(objDisplayElement.FieldSection)
              ' A variable is evaluated against the header; with no variable of that name the
              ' control gets empty text. For an Image element the result is a file name resolved
              ' against gProgDir.
              Case "VARIABLE"
                text = ""
                fName = objDisplayElement.FieldName
                For i = 1 To objKSDataPortSettings.NumVariables
                  If objKSDataPortSettings.Variables(i).Name = fName Then
                    text = CalcKSDataportFormula(FileText, HeaderText, _
                           "", objKSDataPortSettings.Variables(i).Formula)
                    Exit For
                  End If
                Next i
                Do While text.Length > 0
                  If Left(text, 1) >= " " Then
                    Exit Do
                  End If
                  If text.Length > 1 Then
                    text = Mid(text, 2)
                  Else
                    text = ""
                  End If
                Loop
                If UCase(objDisplayElement.Type) = "IMAGE" Then
                  Dim PictureBoxControl1 As PictureBox = objPanel.Controls.Item(iDisplayElement - 1)
                  PictureBoxControl1.Image = LoadPicture(MakeFullPath(gProgDir, text))
                Else
                  objPanel.Controls.Item(iDisplayElement - 1).Text = text
                End If

              Case "SYSTEM"
                fName = objDisplayElement.FieldName
                Select Case UCase(fName)
                  Case "NOW", "DATE", "TIME"
                    'updated by UpdateSystemLabels
                  Case Else
                    text = fName
                    objPanel.Controls.Item(iDisplayElement - 1).Text = text
                End Select

              ' Header values are prefixed with the element's Text, so Text "Total: " and
              ' Total=9.50 show "Total: 9.50".
              Case "HEADER"
                fName = objDisplayElement.FieldName
                text = GetIniText(HeaderText, fName)
                objPanel.Controls.Item(iDisplayElement - 1).Text = objDisplayElement.Text & text

              Case Else
                ' PAYMENTLOOP followed by a number selects that payment loop from the header text,
                ' and this prefix test is case-sensitive; any other section, or PAYMENTLOOP with
                ' no number, reads the field from the header.
                If (objDisplayElement.FieldSection.Length > 11) AndAlso (Left(objDisplayElement.FieldSection, 11) = "PAYMENTLOOP") Then
                  iLineItem = KPCInt(Mid(objDisplayElement.FieldSection, 12))
                Else
                  iLineItem = 0
                End If

                If iLineItem > 0 Then
                  ' An empty loop clears the control rather than showing the element's Text.
                  LineItemText = GetPaymentLoop(HeaderText, iLineItem)
                  If LineItemText.Length > 0 Then
                    fName = objDisplayElement.FieldName
                    text = GetIniText(LineItemText, fName)
                    text = objDisplayElement.Text & text
                    objPanel.Controls.Item(iDisplayElement - 1).Text = text
                  Else
                    text = ""
                    objPanel.Controls.Item(iDisplayElement - 1).Text = text
                  End If
                Else
                  fName = objDisplayElement.FieldName
                  text = GetIniText(HeaderText, fName)
                  text = objDisplayElement.Text & text
                  objPanel.Controls.Item(iDisplayElement - 1).Text = text
                End If

            End Select

          Case "LISTBOX"
            ' The list is rebuilt completely on each call.
            Dim objListBox As KSListBox = objPanel.Controls.Item(iDisplayElement - 1)

            objListBox.ClearList()
            objListBox.NumRows = objListBox.NumRows ' RowHeight of listbox
            Dim NumLines As Integer = KPCInt(GetIniText(FileText, "NumLines"))
            Dim CurrentLineNum As Integer = KPCInt(GetIniText(FileText, "CurrentLineNum"))
            If CurrentLineNum < 1 Then
              CurrentLineNum = 1
            End If

            'if more lines than can be displayed then adjust the starting line with the current line
            'so it is always on the display and as high as possible.
            If NumLines > objListBox.NumRows Then
              iStart = NumLines - objListBox.NumRows + 1
              If CurrentLineNum < iStart Then
                iStart = CurrentLineNum
                iEnd = iStart + objListBox.NumRows - 1
              Else
                iEnd = NumLines
              End If
            Else
              iStart = 1
              iEnd = NumLines
            End If

            fName = objDisplayElement.FieldName
            For iLineItem = iStart To iEnd
              ' FieldSection is compared upper-cased: LINEITEM reads [LineItem<n>], PAYMENTLOOP
              ' reads the n-th payment loop of the whole file, VARIABLE evaluates the named
              ' formula with that row's section as LineItem, and any other name reads one fixed
              ' section for every row.
              If UCase(objDisplayElement.FieldSection) = "LINEITEM" Then
                'line item section
                LineItemText = GetIniSection(FileText, "LineItem" & iLineItem)
                text = GetIniText(LineItemText, fName)
              ElseIf UCase(objDisplayElement.FieldSection) = "PAYMENTLOOP" Then
                'payment loop
                LineItemText = GetPaymentLoop(FileText, iLineItem)
                text = GetIniText(LineItemText, fName)
              ElseIf UCase(objDisplayElement.FieldSection) = "VARIABLE" Then
                LineItemText = GetIniSection(FileText, "LineItem" & iLineItem)
                text = ""
                fName = objDisplayElement.FieldName
                For i = 1 To objKSDataPortSettings.NumVariables
                  If objKSDataPortSettings.Variables(i).Name = fName Then

                    text = CalcKSDataportFormula(FileText, HeaderText, _
                                                 LineItemText, objKSDataPortSettings.Variables(i).Formula)
                    Do While text.Length > 0
                      If Left(text, 1) >= " " Then
                        ' Exit For leaves the variable search as soon as the text starts with a
                        ' printable character, which also ends the stripping loop.
                        Exit For
                      End If
                      If text.Length > 1 Then
                        text = Mid(text, 2)
                      Else
                        text = ""
                      End If
                    Loop
                    Exit For
                  End If

                Next i
              Else
                'other sections
                LineItemText = GetIniSection(FileText, objDisplayElement.FieldSection)
                text = GetIniText(LineItemText, fName)
              End If
              objListBox.AddItem(text)
            Next iLineItem
            ' LineNum tells the list which data line its first row holds.
            objListBox.LineNum = iStart
            objListBox.Refresh()
        End Select
      End If
    Next
  End Sub

  ''' <summary>
  ''' Returns the LineNum-th block starting at a line break followed by "Payment Loop - Name",
  ''' counting from 1. The block, including its leading CRLF, ends at the next marker, otherwise at
  ''' the first blank line after its start, otherwise at the end of the text. A LineNum of 0 or
  ''' beyond the count gives "", and the match is case-sensitive.
  ''' </summary>
  Public Function GetPaymentLoop(ByVal FileText As String, ByVal LineNum As Integer) As String
    Dim iStart As Integer = 0
    Dim iEnd As Integer = 0
    Dim PLNum As Integer = 0
    Dim iPos As Integer = InStr(FileText, vbCrLf & "Payment Loop - Name", CompareMethod.Binary)
    Do While iPos > 0
      PLNum = PLNum + 1
      If PLNum = LineNum Then
        'get the starting point
        iStart = iPos
      ElseIf PLNum > LineNum Then
        'get the ending point
        iEnd = iPos
        Exit Do
      End If
      iPos = InStr(iPos + 1, FileText, vbCrLf & "Payment Loop - Name", CompareMethod.Binary)
    Loop
    Dim sTemp As String = ""
    If iStart > 0 Then
      'the end of the payment loop paragraph
      If iEnd = 0 Then iEnd = InStr(iStart, FileText, vbCrLf & vbCrLf, CompareMethod.Binary)

      'if not found just go to the end of the data.
      If iEnd = 0 Then iEnd = FileText.Length + 1

      sTemp = Mid(FileText, iStart, iEnd - iStart)
    End If
    Return sTemp
  End Function

  'this function retrieves the section text where the section begins with
  'SectionName and ends before the next section.  It strips the section name.
  Public Function GetIniSection(ByVal FileText As String, ByVal SectionName As String) As String
    ' Example: in "[A]" CRLF "x=1" CRLF CRLF "[B]", start = 1 + 1 + 4 = 6, the x; finish is the
    ' CRLF before [B] at 11, and length 11 - 6 - 2 = 3 gives "x=1". The -2 drops the line break
    ' ending the section's last line, so sections are expected to be separated by a blank line.
    Dim start As Integer
    Dim finish As Integer

    start = InStr(FileText, "[" & SectionName & "]", CompareMethod.Binary)

    finish = 0
    If start > 0 Then
      'skip over the section name and the line break
      'format is in an ini file
      '[sectionname]
      '
      '[other section name]
      start = start + SectionName.Length + 4
      ' The next section is found as a line break followed by "[", searched case-sensitively.
      finish = InStr(start, FileText, vbCrLf & "[", CompareMethod.Binary)
      ' With no following section, Len+3 combined with the -2 below takes everything to the end of
      ' the text.
      If (finish = 0) Then
        'if no new section take from here to the end of the file
        finish = FileText.Length + 3
      End If

      If finish > start Then
        Return FileText.Substring(start - 1, finish - start - 2)
      Else
        ' A section with nothing after its header returns one space, so callers can tell
        ' found-but-empty from missing ("").
        Return " "
      End If
    Else
      Return ""
    End If
  End Function

  ''' <summary>
  ''' Returns the text after the first "ParamName=" found anywhere in FileText up to the end of that
  ''' line; in "Qty=4" CRLF "Price=2", Price gives "2". A missing name gives "", an empty value
  ''' gives one space, and the match is case-sensitive.
  ''' </summary>
  Public Function GetIniText(ByVal FileText As String, ByVal ParamName As String) As String
    Dim start As Integer
    Dim finish As Integer

    ' This function returns the string assigned
    ' to ParamName within FileText.
    start = InStr(FileText, ParamName & "=", CompareMethod.Binary)
    If start > 0 Then
      'skip over the paramname= line
      start = start + ParamName.Length + 1
      finish = InStr(start, FileText, vbCrLf, CompareMethod.Binary)
      If finish = 0 Then
        'if no end of line make it the rest of the file
        finish = FileText.Length + 1
      End If
      If finish > start Then
        Return FileText.Substring(start - 1, finish - start)
      Else
        Return " "
      End If
    Else
      Return ""
    End If
  End Function

  ''' <summary>
  ''' Places ctlControl inside a client area of ClientWidth by ClientHeight whose corner is OffSetX,
  ''' OffsetY. Percentages scale the client size; the left margin moves the control right and, added
  ''' to the right margin, shrinks its width, and top and bottom work the same way. Flags bit 1
  ''' measures the right and bottom limits from the offsets instead of from 0.
  ''' </summary>
  Public Sub SetElementSize(ByVal OffSetX As Integer, ByVal OffsetY As Integer, _
                            ByVal ClientWidth As Integer, ByVal ClientHeight As Integer, _
                            ByVal Position As udtPosition, ByVal Margins As udtMargins, ByVal ctlControl As Control, ByVal Flags As Integer)
    Dim bLimit As Boolean
    Dim iValue As Integer
    Dim iMargin As Integer
    Dim iResult As Integer

    bLimit = False
    With Position.Left
      If .Units = enUnits.Percentage Then
        iValue = Fix(ClientWidth * .Value / 100.0)
        bLimit = True
      Else
        iValue = .Value
      End If
    End With
    With Margins.Left
      If .Units = enUnits.Percentage Then
        iMargin = Fix(ClientWidth * .Value / 100.0)
      Else
        iMargin = .Value
      End If
    End With

    ' Example: ClientWidth 1000, offset 0, Left 10% and left margin 1% give 100 + 10, so Left is
    ' 110.
    iResult = OffSetX + iValue + iMargin

    ' Only percentage positions are clamped to the offset, so a negative pixel position can move
    ' the control outside the area.
    If bLimit AndAlso iResult < OffSetX Then iResult = OffSetX
    ctlControl.Left = iResult

    bLimit = False
    With Position.Width
      If .Units = enUnits.Percentage Then
        iValue = Fix(ClientWidth * .Value / 100.0)
        ' Half-percent rounding: ClientWidth 333 at 50% gives Fix(166.5) = 166, and 16650 Mod 100
        ' = 50 rounds it up to 167.
        If ((ClientWidth * .Value) Mod 100) >= 50 Then
          iValue = iValue + 1
        End If
        ' A one-pixel gap at the right edge is closed by widening one more pixel.
        If (ClientWidth - (ctlControl.Left + iValue)) = 1 Then
          iValue = iValue + 1
        End If

        bLimit = True
      Else
        iValue = .Value
      End If
    End With
    With Margins.Right
      If .Units = enUnits.Percentage Then
        iMargin = iMargin + Fix(ClientWidth * .Value / 100.0)
      Else
        iMargin = iMargin + .Value
      End If
    End With

    ' Continuing the example, Width 50% gives 500, minus left and right margins of 10 each, so the
    ' width is 480.
    iResult = iValue - iMargin
    ' Percentage widths are cut so the control ends at most one pixel past the area; Left 900 and
    ' width 200 in a 1000-pixel area become width 101.
    If bLimit = True Then
      If (Flags And 1) <> 0 Then
        If (ctlControl.Left - OffSetX) + iResult - 1 > ClientWidth Then
          iResult = ClientWidth - (ctlControl.Left - OffSetX) + 1
        End If
      Else
        If (ctlControl.Left) + iResult - 1 > ClientWidth Then
          iResult = ClientWidth - ctlControl.Left + 1
        End If
      End If
    End If
    ctlControl.Width = iResult

    ' Vertical placement repeats the horizontal rules with ClientHeight, OffsetY, Top and Bottom.
    bLimit = False
    With Position.Top
      If .Units = enUnits.Percentage Then
        iValue = Fix(ClientHeight * .Value / 100.0)
        bLimit = True
      Else
        iValue = .Value
      End If
    End With
    With Margins.Top
      If .Units = enUnits.Percentage Then
        iMargin = Fix(ClientHeight * .Value / 100.0)
      Else
        iMargin = .Value
      End If
    End With

    iResult = OffsetY + iValue + iMargin
    If bLimit AndAlso iResult < OffsetY Then iResult = OffsetY
    ctlControl.Top = iResult

    bLimit = False
    With Position.Height
      If .Units = enUnits.Percentage Then
        iValue = Fix(ClientHeight * .Value / 100.0)
        If ((ClientHeight * .Value) Mod 100) >= 50 Then
          iValue = (iValue + 1)
        End If
        If (ClientHeight - (ctlControl.Top + iValue)) = 1 Then
          iValue = iValue + 1
        End If

        bLimit = True
      Else
        iValue = .Value
      End If
    End With
    With Margins.Bottom
      If .Units = enUnits.Percentage Then
        iMargin = iMargin + Fix(ClientHeight * .Value / 100.0)
      Else
        iMargin = iMargin + .Value
      End If
    End With

    iResult = iValue - iMargin
    If bLimit = True Then
      If (Flags And 1) <> 0 Then
        If (ctlControl.Top - OffsetY) + iResult - 1 > ClientHeight Then
          iResult = ClientHeight - (ctlControl.Top - OffsetY) + 1
        End If
      Else
        If (ctlControl.Top) + iResult - 1 > ClientHeight Then
          iResult = ClientHeight - ctlControl.Top + 1
        End If
      End If
    End If
    ctlControl.Height = iResult

  End Sub

  ''' <summary>
  ''' A colon is taken as a drive letter or URL scheme and such input is returned unchanged;
  ''' anything else is resolved against gProgDir, so page.htm becomes gProgDir &amp; "page.htm".
  ''' </summary>
  Public Function GetURL(ByVal InputFile As String) As String
    ' if there's no colon, assume it's a relative file name and make it fully qualified
    If InStr(InputFile, ":") = 0 Then
      Return MakeFullPath(gProgDir, InputFile)
    Else
      Return InputFile
    End If

  End Function

  ''' <summary>
  ''' A child element wins, and an empty element returns one space so callers' Length &gt; 0 tests
  ''' still see it as present. Only without such a child is an attribute of the current node read,
  ''' which gives "" when absent.
  ''' </summary>
  Public Function GetXMLValue(ByVal root As XPathNavigator, ByVal paramName As String) As String
    'This function reads either an Element or an attribute.  I don't advise
    'putting an element and attribute with the same name under the current
    'node, but if you do, it looks for the element first.
    Dim sText As String
    Dim nav As XPathNavigator

    sText = ""
    nav = root.Clone
    If nav.MoveToChild(paramName, "") Then
      'retrieves the value of paramName if it is an element
      sText = nav.Value
      If Len(sText) = 0 Then sText = " "
    ElseIf nav.HasAttributes Then
      'retrieves the value if paramName is an attribute of the current node
      sText = nav.GetAttribute(paramName, "")
    End If
    Return sText
  End Function

  ''' <summary>
  ''' MoveToFollowing searches forward in document order from root, not only among its children; the
  ''' result is "" when nothing matches or the attribute is absent.
  ''' </summary>
  Public Function GetXMLValueAttrib(ByVal root As XPathNavigator, ByVal paramName As String, ByVal attribName As String) As String
    'This function reads an attribute of the following element with the given name
    Dim sText As String
    Dim nav As XPathNavigator

    sText = ""
    nav = root.Clone
    If nav.MoveToFollowing(paramName, "") Then
      If nav.IsNode() Then
        sText = nav.GetAttribute(attribName, "")
      End If
    End If
    Return sText
  End Function

  ''' <summary>
  ''' Rebuilds FileNames for a panel whose InputFile contains * or ?, as full paths in the order Dir
  ''' returns them, starting at index 1. Without wildcards the list stays empty and GetNextFileName
  ''' uses InputFile itself. Errors during the scan are ignored and keep the names found so far.
  ''' </summary>
  Sub LoadInputFileNames(ByVal panelNum As Integer)
    Dim s As String
    Dim FileDir As String
    With gPanelSettings(panelNum)
      .NumFileNames = 0
      ReDim .FileNames(0)

      If .InputFile.Length = 0 Then
        Exit Sub
      End If

      s = .InputFile
      If (InStr(s, "*") = 0) And (InStr(s, "?") = 0) Then
        Exit Sub
      End If

      s = MakeFullPath(gProgDir, s)
      Try


        FileDir = PathOnly(s)
        ' Dir keeps its search state between calls, so each Dir() below continues this search; a
        ' Dir call with a pattern in between would restart it.
        s = Dir(s, FileAttribute.Normal)


        Do While s <> ""
          .NumFileNames = .NumFileNames + 1
          If .NumFileNames > UBound(.FileNames) Then
            ' The array grows in steps of 64 and is trimmed to the exact count afterwards.
            ReDim Preserve .FileNames(.NumFileNames + 63)
          End If
          .FileNames(.NumFileNames) = MakeFullPath(FileDir, s)
          s = Dir()
        Loop
      Catch
      End Try
      ReDim Preserve .FileNames(.NumFileNames)
    End With

  End Sub

  ''' <summary>
  ''' Cycles through the wildcard list, so with three names successive calls return names 1, 2, 3, 1
  ''' and so on. A single match is always returned; with no list the resolved InputFile is returned,
  ''' or "" when it does not exist.
  ''' </summary>
  Public Function GetNextFileName(ByVal panelNum As Integer) As String
    With gPanelSettings(panelNum)
      If .NumFileNames > 1 Then
        .LastFileNum = .LastFileNum + 1
        If .LastFileNum > .NumFileNames Then
          .LastFileNum = 1
        End If
        GetNextFileName = .FileNames(.LastFileNum)
      ElseIf .NumFileNames = 1 Then
        GetNextFileName = .FileNames(1)
      Else
        GetNextFileName = MakeFullPath(gProgDir, .InputFile)
        If KSFileExists(GetNextFileName) = False Then
          GetNextFileName = ""
        End If
      End If
    End With
  End Function

  ''' <summary>
  ''' Any exception is swallowed and the function returns False, its default value.
  ''' </summary>
  Public Function KSFileExists(ByVal fileName As String) As Boolean
    Try
      KSFileExists = My.Computer.FileSystem.FileExists(fileName)
    Catch eX As Exception
    End Try
  End Function

  ''' <summary>
  ''' ON, TRUE, YES and OFF, FALSE, NO are matched in any letter case; anything else is true only if
  ''' it parses to a non-zero integer, so "2" is true and "abc" is false.
  ''' </summary>
  Public Function KPCTrueFalse(ByVal sText As String) As Boolean
    Dim sText2 As String
    sText2 = UCase(Trim(sText))
    If (sText2 = "ON") Or (sText2 = "TRUE") Or (sText2 = "YES") Then
      Return True
    ElseIf (sText2 = "OFF") Or (sText2 = "FALSE") Or (sText2 = "NO") Then
      Return False
    ElseIf KPCInt(sText2) <> 0 Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Accepts RGB(r,g,b) text, an OLE colour number, or a colour name. RGB parts are read up to the
  ''' closing parenthesis and missing parts stay 0; RGB(10,20,30) packs to 10 + 20*256 + 30*65536 =
  ''' 1971210, which ColorTranslator.FromOle reads back as the same three values.
  ''' </summary>
  Public Function KPCColor(ByVal sText As String) As Color
    Dim sTempText As String
    Dim i As Integer
    Dim red As Short
    Dim green As Short
    Dim blue As Short
    Dim vbColor As Integer
    Dim net20Color As Color

    sTempText = sText
    i = InStr(sTempText, "RGB(")
    If i > 0 Then
      red = 0
      green = 0
      blue = 0
      i = i + 4
      If i < Len(sTempText) Then
        sTempText = Mid(sTempText, i)
        i = InStr(sTempText, ")")
        If i > 0 Then
          sTempText = Left(sTempText, i - 1)
          i = InStr(sTempText, ",")
          If i > 0 Then
            red = KPCInt(Left(sTempText, i - 1))
            If i < Len(sTempText) Then
              sTempText = Mid(sTempText, i + 1)
              i = InStr(sTempText, ",")
              If i > 0 Then
                green = KPCInt(Left(sTempText, i - 1))
                If i < Len(sTempText) Then
                  blue = KPCInt(Mid(sTempText, i + 1))
                End If
              End If
            End If
          End If
        End If
      End If
      vbColor = RGB(red, green, blue)
      net20Color = ColorTranslator.FromOle(vbColor)
    ElseIf IsNumeric(sTempText) Then
      vbColor = KPCInt(sTempText)
      net20Color = ColorTranslator.FromOle(vbColor)
    Else
      net20Color = Color.FromName(sTempText)
    End If
    Return net20Color
  End Function

  ''' <summary>
  ''' Returns a Single, so values pass through single precision; blank or unparsable text gives 0.
  ''' </summary>
  Public Function KPCDbl(ByVal sText As String) As Single
    Dim sText2 As String
    sText2 = Trim(sText)
    KPCDbl = 0
    If Len(sText2) > 0 Then
      Try
        KPCDbl = CSng(sText)
      Catch ex As Exception
      End Try
    End If
  End Function

  ''' <summary>
  ''' Blank or unparsable text gives 0; CalcFormula relies on this when text reaches a numeric
  ''' operator.
  ''' </summary>
  Public Function KPCDec(ByVal sText As String) As Decimal
    Dim sText2 As String
    sText2 = Trim(sText)
    KPCDec = 0
    If Len(sText2) > 0 Then
      Try
        KPCDec = CDec(sText)
      Catch ex As Exception
      End Try
    End If
  End Function


  ''' <summary>
  ''' Blank or unparsable text, or a value outside Integer range, gives 0; CInt rounds halves to
  ''' even, so "2.5" gives 2.
  ''' </summary>
  Public Function KPCInt(ByVal sText As String) As Integer
    Dim sText2 As String
    sText2 = Trim(sText)
    KPCInt = 0
    If Len(sText2) > 0 Then
      Try
        KPCInt = CInt(sText)
      Catch ex As Exception
      End Try
    End If
  End Function

  ''' <summary>
  ''' Same rules as KPCInt with the Long range; CalcFormula uses it for &amp;&amp; and ||.
  ''' </summary>
  Public Function KPCLng(ByVal sText As String) As Long
    Dim sText2 As String
    sText2 = Trim(sText)
    KPCLng = 0
    If Len(sText2) > 0 Then
      Try
        KPCLng = CLng(sText)
      Catch ex As Exception
      End Try
    End If
  End Function

  ''' <summary>
  ''' Blank or unparsable text gives 0.
  ''' </summary>
  Public Function KPCSng(ByVal sText As String) As Single
    Dim sText2 As String
    sText2 = Trim(sText)
    KPCSng = 0
    If Len(sText2) > 0 Then
      Try
        KPCSng = CSng(sText)
      Catch ex As Exception
      End Try
    End If
  End Function

  ''' <summary>
  ''' A quotient too large for Decimal is also caught and gives 0.
  ''' </summary>
  Public Function Divide(ByVal Num1 As Decimal, ByVal Num2 As Decimal) As Decimal
    'gets the result of a division without crashing on divide by zero
    If Num2 = 0 Then
      Return 0
    Else
      Try
        Return Num1 / Num2
      Catch ex As Exception
        Return 0
      End Try
    End If
  End Function

  ''' <summary>
  ''' Creates a WebBrowser with the same location, size, URL and visibility; the new control is not
  ''' added to any parent here.
  ''' </summary>
  Public Function CloneWebBrowser(ByRef sBrowser As WebBrowser) As WebBrowser

    Dim pd As New WebBrowser
    With sBrowser
      pd.Location = .Location
      pd.Size = .Size
      pd.Url = .Url
      pd.Visible = .Visible
    End With
    Return pd
  End Function

  ''' <summary>
  ''' Copies Browser1's layout, scroll-bar setting, URL and visibility onto Browser2; setting Url
  ''' makes Browser2 navigate.
  ''' </summary>
  Public Sub CopyWebBrowserSettings(ByRef Browser1 As WebBrowser, ByRef Browser2 As WebBrowser)

    With Browser1
      Browser2.Location = .Location
      Browser2.Size = .Size
      Browser2.ScrollBarsEnabled = .ScrollBarsEnabled
      Browser2.Url = .Url
      Browser2.Visible = .Visible
    End With
  End Sub

  ''' <summary>
  ''' Finds a switch in gCommandLine case-insensitively and returns its value. A name gets "="
  ''' unless it already ends with "=" or starts with "/", so SettingsFile looks for SETTINGSFILE=
  ''' while /D looks for /D followed by spaces. A quoted value runs to the next quote, otherwise to
  ''' the next space. Returns "" when the switch is absent and one space when nothing follows it.
  ''' </summary>
  Public Function GetCommandLineSwitchText(ByVal sSwitchName As String) As String
    Dim iStart, iEnd As Integer
    Dim sSwitch As String = UCase(sSwitchName)
    If sSwitch.Length > 0 AndAlso Right(sSwitch, 1) <> "=" AndAlso Left(sSwitch, 1) <> "/" Then
      sSwitch = sSwitch & "="
    End If
    iStart = InStr(UCase(gCommandLine), sSwitch)
    If iStart = 0 Then
      Return ""
    End If
    iStart = iStart + Len(sSwitch)
    'skip the spaces after the switch
    Do Until Not (Mid(gCommandLine, iStart, 1) = " ") Or iStart > Len(gCommandLine)
      iStart = iStart + 1
    Loop
    If iStart <= Len(gCommandLine) Then
      ' Quotes are honoured only when at least two characters follow the opening one;
      ' SettingsFile="C:\a b.xml" returns C:\a b.xml.
      If (iStart < Len(gCommandLine) - 1) And (Mid(gCommandLine, iStart, 1) = """") Then
        'the value is enclosed in double quotes
        iStart = iStart + 1
        iEnd = InStr(iStart, gCommandLine, """")
        If iEnd = 0 Then
          iEnd = Len(gCommandLine) + 1
        End If
      Else
        iEnd = iStart
        Do Until (Mid(gCommandLine, iEnd, 1) = " ") Or iEnd > Len(gCommandLine)
          iEnd = iEnd + 1
        Loop
      End If
      Return Trim(Mid(gCommandLine, iStart, iEnd - iStart))
    End If
    Return " "
  End Function

  ''' <summary>
  ''' Resolves FileName against gProgDir and returns Nothing for any failure, including an empty or
  ''' missing file. The MemoryStream is left open because GDI+ needs a bitmap's stream to stay open
  ''' for the bitmap's lifetime.
  ''' </summary>
  Public Function LoadPicture(ByVal FileName As String) As Bitmap
    Dim sFullName As String = MakeFullPath(gProgDir, FileName)
    Dim objBitmap As Bitmap
    Try
      ' The bytes are read through managed IO, which maps "\" paths under Mono; GDI+ does not.
      objBitmap = New Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(sFullName)))
    Catch
      objBitmap = Nothing
    End Try
    Return objBitmap
  End Function

  ''' <summary>
  ''' Strips a leading sProgDir compared case-insensitively, so with C:\P\ the path c:\p\img\a.png
  ''' becomes img\a.png and C:\P\ itself becomes empty; other paths come back trimmed but otherwise
  ''' unchanged.
  ''' </summary>
  Public Function MakeRelativePath(ByVal sProgDir As String, ByVal sPath As String) As String
    Dim sText As String = Trim(sPath)
    Dim iLen As Integer = sProgDir.Length
    If Len(sText) >= iLen AndAlso UCase(Left(sText, iLen)) = UCase(sProgDir) Then
      If Len(sText) > iLen Then
        sText = Mid(sText, iLen + 1)
      Else
        sText = ""
      End If
    End If
    MakeRelativePath = sText
  End Function

  ''' <summary>
  ''' Examples with gProgDir C:\P\: "" gives C:\P\, and "img" gives C:\P\img\ (no dot, so it is
  ''' treated as a folder). "img\a.png" gives C:\P\img\a.png, "\x\a.png" gives C:\x\a.png, and
  ''' ":\a.png" gives C:\a.png. \\server\a.png, D:\a.png and /srv/a.png are unchanged.
  ''' </summary>
  Public Function MakeFullPath(ByVal sProgDir As String, ByVal sPath As String) As String
    Dim sText As String = Trim(sPath)
    If sText.Length = 0 Then
      sText = sProgDir
    ElseIf Left(sText, 1) = "/" Then
      'a path that is already absolute on this machine stays as it is
    Else
      'a name without an extension is a directory
      If (Not (Right(sText, 1) = ":") And Not (Right(sText, 1) = "\")) AndAlso InStr(sText, ".") = 0 Then
        ' The dot test covers the whole text, so a dot in any folder name keeps it treated as a
        ' file name.
        sText = sText & "\"
      End If
      ' The root and drive cases below take the first one or two characters of sProgDir, so they
      ' assume it begins with a drive letter and colon.
      If Not (Left(sText, 1) = "\") And InStr(sText, ":") = 0 Then
        sText = sProgDir & sText
      Else
        If InStr(sText, ":") = 0 And InStr(sText, "\\") = 0 Then
          sText = Left(sProgDir, 2) & sText
        End If
        If InStr(sText, ":") = 1 Then
          sText = Left(sProgDir, 1) & sText
        End If
      End If
    End If
    MakeFullPath = sText
  End Function

  ''' <summary>
  ''' Keeps everything up to and including the last backslash, or up to the last colon when there is
  ''' none: C:\P\a.txt gives C:\P\, C:a.txt gives C:, and a bare name gives "".
  ''' </summary>
  Public Function PathOnly(ByVal FullFileName As String) As String
    Dim iPos As Integer
    Dim sText As String = Trim(FullFileName)
    If sText.Length = 0 Then
      sText = ""
    Else
      iPos = InStrRev(sText, "\")
      If iPos > 0 Then
        sText = Left(sText, iPos)
      Else
        iPos = InStrRev(sText, ":")
        If iPos > 0 Then
          sText = Left(sText, iPos)
        Else
          sText = ""
        End If
      End If
    End If
    PathOnly = sText
  End Function

  ''' <summary>
  ''' Mirror of PathOnly: the text after the last backslash, or after the last colon; a trailing
  ''' separator gives "" and a bare name is returned trimmed.
  ''' </summary>
  Public Function FileNameOnly(ByVal FullFileName As String) As String
    Dim iPos As Integer
    Dim sText As String = Trim(FullFileName)
    If sText.Length > 0 Then
      iPos = InStrRev(sText, "\")
      If iPos > 0 Then
        If iPos < Len(sText) Then
          sText = Mid(sText, iPos + 1)
        Else
          sText = ""
        End If
      Else
        iPos = InStrRev(sText, ":")
        If iPos > 0 Then
          If iPos < Len(sText) Then
            sText = Mid(sText, iPos + 1)
          Else
            sText = ""
          End If
        End If
      End If
    End If
    FileNameOnly = sText
  End Function

  ''' <summary>
  ''' Percentage is 0, so a zeroed udtRelPoint is read as a percentage.
  ''' </summary>
  Public Enum enUnits
    Percentage = 0
    Pixels = 1
  End Enum

  ''' <summary>
  ''' Panel border from the settings. ThinLine (1) is the one the program may draw itself.
  ''' </summary>
  Public Enum enBorderStyle
    Empty = 0
    ThinLine = 1
    ThreeD = 2
  End Enum

  ''' <summary>
  ''' A length or coordinate that SetElementSize turns into pixels; Value is a percentage of the
  ''' client size or a pixel count, depending on Units.
  ''' </summary>
  Public Structure udtRelPoint
    Dim Value As Double
    Dim Units As enUnits
  End Structure

  ''' <summary>
  ''' Cache entry shared by every KSDataPort panel reading FileName. LastTimeStamp holds the write
  ''' time at the last read, or ksDate0 before the first; FileText is the content passed to
  ''' UpdateKSDataportDisplay.
  ''' </summary>
  Public Structure udtCachedFile
    Dim FileName As String
    Dim LastTimeStamp As Date
    Dim LastTimeChecked As Date
    Dim FileText As String
  End Structure

  Public Structure udtPosition
    Dim Left As udtRelPoint
    Dim Top As udtRelPoint
    Dim Width As udtRelPoint
    Dim Height As udtRelPoint
  End Structure

  ''' <summary>
  ''' Left and Top also move the element, while Right and Bottom only shrink it.
  ''' </summary>
  Public Structure udtMargins
    Dim Left As udtRelPoint
    Dim Top As udtRelPoint
    Dim Right As udtRelPoint
    Dim Bottom As udtRelPoint
  End Structure

  Public Structure udtFontSettings
    Dim Name As String 'Name - font name
    Dim Size As udtRelPoint '(font height)
    Dim Bold As Boolean 'Bold
  End Structure

  ''' <summary>
  ''' One display element of a KSDataPort panel, stored in reverse XML order; style fields stay as
  ''' text until CreatePanels converts them.
  ''' </summary>
  Public Structure udtDisplayElementSettings
    Dim Type As String              'type of element - Label, ListBox, Image
    Dim FieldSection As String      'section of the dataport file
    Dim FieldName As String         'field name in the section
    Dim Text As String              'text in front of the field value
    Dim Alignment As String         'Left, Center, Right
    Dim BorderStyle As String
    Dim BackColor As String
    Dim ForeColor As String
    Dim Position As udtPosition
    Dim Margins As udtMargins
    Dim FontSettings As udtFontSettings
    Dim AltLineColor As String      'alternate row color
    Dim NumRows As Integer          'number of rows to display
    Dim RowHeightStr As String
  End Structure

  Public Structure udtVariable
    Dim Name As String
    Dim Formula As String
  End Structure

  ''' <summary>
  ''' Both arrays are 1-based with the counts giving the used slots; DisplayElements(i) corresponds
  ''' to control i-1 of its panel.
  ''' </summary>
  Public Structure udtKSDataPortSettings
    Dim NumVariables As Integer
    Dim Variables() As udtVariable
    Dim NumDisplayElements As Integer
    Dim DisplayElements() As udtDisplayElementSettings
  End Structure

  Public Structure udtImageViewerSettings
    Dim Layout As System.Windows.Forms.ImageLayout
  End Structure

  Public Structure udtMediaPlayerSettings
    Dim Alignment As Integer 'Alignment Left, Center, Right - used to align the movie when the mediaplayer isn't the same size as the movie
    Dim SoundOn As Integer ' 1 true 0 false -1 default - use the value from the media file.
    Dim Volume As Integer ' 0 to 100 = %
  End Structure

  ''' <summary>
  ''' PanelNum indexes gPanels and Fieldnum is the 1-based display element, whose control sits at
  ''' index Fieldnum-1; Text is an optional Format pattern.
  ''' </summary>
  Public Structure udtSystemLabels
    Dim PanelNum As Integer
    Dim Fieldnum As Integer
    Dim FieldName As String
    Dim Text As String
  End Structure

  ''' <summary>
  ''' RestrictionLastUsed holds when the formula was last true or the panel last refreshed, or
  ''' ksDate0 when no timeout is running; MinTimeInUse is set while a false formula is held back by
  ''' MinTime.
  ''' </summary>
  Public Structure udtPanelRestriction
    Dim Action As String 'Action - Show the panel or Hide the panel
    Dim Formula As String 'Formula - string values enclosed in double quotes. Fields enclosed in []
    Dim RestrictionLastUsed As Date
    Dim MinTime As Double 'Minimum time in seconds that this needs to be displayed
    Dim MinTimeInUse As Boolean
    Dim MaxTime As Double 'Maximum time in seconds between showings
  End Structure

  ''' <summary>
  ''' Per-panel settings parallel to gPanels. SettingsPtr indexes the table for Type and is 0 until
  ''' one is allocated. For KSDataPort panels UpdateInterval moves between a hundredth of
  ''' MaxUpdateInterval and the maximum; other types keep the two equal. FileNames is the 1-based
  ''' wildcard list with LastFileNum the position last returned, and the LastFile fields describe
  ''' the last file loaded so unchanged files are not reloaded.
  ''' </summary>
  Public Structure udtPanelSettings
    Dim Position As udtPosition
    Dim Margins As udtMargins
    Dim BorderStyle As Integer
    Dim BorderColor As Color
    Dim BorderWidth As Integer
    Dim Restriction As udtPanelRestriction
    Dim Type As String 'Panel Type - HTML, ImageViewer, MediaPlayer, KSDataPort
    Dim InputFile As String
    Dim UpdateInterval As Double 'Update Interval in seconds
    Dim MaxUpdateInterval As Double
    Dim LastUpdate As Date
    Dim SettingsPtr As Integer  'pointer into the settings table for the panel type
    Dim NumFileNames As Integer
    Dim FileNames() As String
    Dim LastFileNum As Integer
    Dim LastFileName As String
    Dim LastFileLen As Long
    Dim LastFileDate As Date
  End Structure

End Module
