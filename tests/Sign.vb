' Starts the sign the way the program does, on files written to a fresh folder in the program folder.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Sign
    Public Dir As String     ' the test's folder, relative to gProgDir, ending in "\"
    Public FullDir As String ' the same folder as a path of this machine

    ''' <summary>Makes a fresh folder for the test's files.</summary>
    Sub NewFolder()
        Dim name As String = "t" & Path.GetRandomFileName().Replace(".", "")
        Dir = name & "\"
        FullDir = Path.Combine(My.Application.Info.DirectoryPath, name)
        Directory.CreateDirectory(FullDir)
    End Sub

    Sub WriteFile(ByVal name As String, ByVal text As String)
        File.WriteAllText(Path.Combine(FullDir, name), text)
    End Sub

    Sub WritePicture(ByVal name As String, ByVal width As Integer, ByVal height As Integer)
        Using b As New Bitmap(width, height)
            b.Save(Path.Combine(FullDir, name), Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>Settings with the given panels, written as s.xml.</summary>
    Function Settings(ByVal panels As String, Optional ByVal extra As String = "", Optional ByVal window As String = Nothing) As String
        If window Is Nothing Then
            window = "<State>Normal</State><Position><Left units=""pixels"">0</Left><Top units=""pixels"">0</Top>" &
                "<Width units=""pixels"">800</Width><Height units=""pixels"">600</Height></Position>"
        End If
        Return "<DigitalSignControllerSettings><Description>test</Description>" & extra &
            "<ProgramWindow>" & window & "</ProgramWindow><Panels>" & panels & "</Panels></DigitalSignControllerSettings>"
    End Function

    ''' <summary>Writes the settings and shows FrmMain as the program does (Load, then Shown).</summary>
    Function Start(ByVal panels As String, Optional ByVal args As String = "", Optional ByVal extra As String = "",
                   Optional ByVal window As String = Nothing) As FrmMain
        If FullDir Is Nothing OrElse Not Directory.Exists(FullDir) Then NewFolder()
        WriteFile("s.xml", Settings(panels, extra, window))
        gCommandLine = "SettingsFile=" & Dir & "s.xml " & args
        Dim f As New FrmMain
        f.Show()
        Pump(300)
        Return f
    End Function

    ''' <summary>Raises a control's event the way Windows Forms does, through its protected On... method.</summary>
    Sub Raise(ByVal target As Control, ByVal onMethod As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(onMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {e})
    End Sub

    Sub Pump(ByVal milliseconds As Integer)
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Now < until
    End Sub

    ''' <summary>Pumps until the condition holds or the time runs out.</summary>
    Function WaitFor(ByVal condition As Func(Of Boolean), ByVal milliseconds As Integer) As Boolean
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        Do Until condition()
            If Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Runs trigger, which opens a modal box of type T (the newest one shown); act works it and must
    ''' close it. A failing act closes the box and fails the test.
    ''' </summary>
    Sub WithDialog(Of T As Form)(ByVal trigger As Action, ByVal act As Action(Of T), Optional ByVal typeName As String = Nothing)
        Dim failure As Exception = Nothing
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim box = Application.OpenForms.OfType(Of T)().LastOrDefault(Function(x) x.Modal AndAlso x.Visible AndAlso (typeName Is Nothing OrElse x.GetType().Name = typeName))
                                   If box Is Nothing Then Return
                                   timer.Stop()
                                   Try
                                       act(box)
                                   Catch ex As Exception
                                       failure = ex
                                       box.Close()
                                   End Try
                               End Sub
        timer.Start()
        trigger()
        timer.Dispose()
        If failure IsNot Nothing Then Throw New Exception("in the dialog", failure)
    End Sub

    ''' <summary>Runs trigger, which shows a message box; answers it and returns its text.</summary>
    Function MessageBoxText(ByVal trigger As Action, Optional ByVal answer As DialogResult = DialogResult.No) As String
        Dim text As String = Nothing
        WithDialog(Of Form)(trigger, Sub(box)
                                         text = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                         box.DialogResult = answer
                                     End Sub, "MessageBoxForm")
        Return text
    End Function

    Sub Close(ByVal f As FrmMain)
        f.tmrTrialMessage.Enabled = False
        f.RemoveAllPanels()
        If gFrmTrialMessage IsNot Nothing Then gFrmTrialMessage.Dispose()
        gFrmTrialMessage = Nothing
        f.Dispose()
        FullDir = Nothing
    End Sub
End Module
