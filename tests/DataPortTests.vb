''' <summary>
''' Checks KSDataPort panels against a data file of the kind a till writes. Panel XML is built from
''' the Element, Variable and Panel helpers, and the sign is started on it. The file is then
''' rewritten through WriteData and the tests wait for the timer to read it, or the text is handed
''' straight to UpdateKSDataportDisplay. Results are read off the controls that Ctl finds for each
''' display element. Each test calls Sign.NewFolder before anything is written, because WriteData
''' and Panel both point into that folder.
''' </summary>
Public Class DataPortTests
    Private Shared ReadOnly Data As String = String.Join(vbCrLf, {
        "SerialNumber=KS0001234", "[Header]", "Total=12.50", "Customer=Bob Smith", "NumLines=3", "CurrentLineNum=1",
        "Payment Loop - Name=Cash", "Amount=10.00", "Payment Loop - Name=Card", "Amount=2.50", "",
        "[LineItem1]", "Description=Coffee", "", "[LineItem2]", "Description=Tea", "", "[LineItem3]", "Description=Scone"})
    ''' <summary>
    ''' The stamp rises one minute per write, so every write carries a later write time than the one
    ''' before, even two writes within one timer tick. Being Shared, it keeps rising across tests in
    ''' one run.
    ''' </summary>
    Private Shared mStamp As Date = New Date(2020, 1, 1)

    ''' <summary>Writes the data-port file with a write time of its own, as the POS writes it.</summary>
    Private Shared Sub WriteData(ByVal text As String)
        ' The file goes in the current test folder; Panel names the same folder, joined with "/",
        ' as the InputFile.
        Dim name = Path.Combine(Sign.FullDir, "data.txt")
        File.WriteAllText(name, text)
        mStamp = mStamp.AddMinutes(1)
        File.SetLastWriteTime(name, mStamp)
    End Sub

    Private Shared Function Element(ByVal type As String, ByVal section As String, ByVal field As String, Optional ByVal text As String = "", Optional ByVal extra As String = "") As String
        ' Every element gets the same position (Left 0, Width 100, Top 0, Height 5). The text and
        ' extra go into the XML as given, so callers pass only XML-safe text; only formulas are
        ' escaped, in Variable.
        Return "<Element Type=""" & type & """ FieldSection=""" & section & """ FieldName=""" & field & """ Text=""" & text & """>" & extra &
            "<Position><Left>0</Left><Width>100</Width><Top>0</Top><Height>5</Height></Position></Element>"
    End Function

    Private Shared Function Panel(ByVal elements As String, Optional ByVal variables As String = "", Optional ByVal restriction As String = "",
                                  Optional ByVal file As String = "data.txt") As String
        ' The restriction goes ahead of the KSDataPort block, and the panel reads data.txt unless
        ' another file is named.
        Return "<Panel Type=""KSDataPort"">" & restriction & "<KSDataPort><InputFile>" & Sign.FullDir & "/" & file & "</InputFile><Variables>" & variables &
            "</Variables><DisplayElements>" & elements & "</DisplayElements></KSDataPort></Panel>"
    End Function

    ''' <summary>Starts the sign on the data file (after Sign.NewFolder); the first reading only primes the cache.</summary>
    Private Shared Function StartOnData(ByVal panels As String) As FrmMain
        ' The file exists before the sign starts, so the first reading finds it. The 600 ms pump
        ' lets that reading happen; it only primes, so a later write is needed before fields show.
        WriteData(Data)
        Dim f = Sign.Start(panels)
        Sign.Pump(600)
        Return f
    End Function

    ''' <summary>The control of the panel's display element with this field name.</summary>
    Private Shared Function Ctl(ByVal field As String, Optional ByVal section As String = Nothing, Optional ByVal panelNum As Integer = 1) As Control
        ' DisplayElements is indexed from 1 and the panel's Controls from 0, hence i - 1; this
        ' relies on one control per element, in element order. With no section, the first element
        ' of that field name wins, so "Amount" alone would give the PAYMENTLOOP1 one. With no
        ' match, Nothing comes back and the caller's .Text throws.
        With gKSDataPortSettings(gPanelSettings(panelNum).SettingsPtr)
            For i = 1 To .NumDisplayElements
                If .DisplayElements(i).FieldName = field AndAlso (section Is Nothing OrElse .DisplayElements(i).FieldSection = section) Then Return gPanels(panelNum).Controls(i - 1)
            Next
        End With
        Return Nothing
    End Function

    <Fact>
    Sub DataPanelShowsTheFileAndEachLaterWrite()
        Sign.NewFolder()
        ' the first panel's file is missing, which counts as a change on every tick, for that panel alone
        Dim f = StartOnData(Panel("", , , "gone.txt") & Panel(Element("Label", "Header", "Customer", "Customer: ") & Element("Label", "Header", "Total") &
                                  Element("Label", "System", "Date", "yyyy-MM-dd")))
        Try
            ' System fields need no file: the element's text serves as the date format and shows
            ' at once.
            Assert.Equal(Now.ToString("yyyy-MM-dd"), Ctl("Date", , 2).Text)
            Assert.Equal("Customer: ", Ctl("Customer", , 2).Text) ' primed, not shown yet
            Assert.True(Sign.WaitFor(Function() gPanelSettings(2).UpdateInterval = 1, 5000)) ' polling backs off
            ' The text is the same as the priming write; only the new write time differs, and that
            ' is enough for the panel to show it.
            WriteData(Data)
            Assert.True(Sign.WaitFor(Function() Ctl("Customer", , 2).Text = "Customer: Bob Smith", 3000))
            WriteData(Data.Replace("Bob Smith", "Al"))
            Assert.True(Sign.WaitFor(Function() Ctl("Customer", , 2).Text = "Customer: Al", 3000))
            File.Delete(Path.Combine(Sign.FullDir, "data.txt"))
            ' With the file gone the fields empty, but the element's own text stays as a prefix,
            ' so Customer falls back to "Customer: " and Total to "".
            Assert.True(Sign.WaitFor(Function() Ctl("Customer", , 2).Text = "Customer: " AndAlso Ctl("Total", , 2).Text = "", 3000))
        Finally
            Sign.Close(f)
        End Try
    End Sub

    Private Shared Function Variable(ByVal name As String, ByVal formula As String) As String
        ' Escaping keeps <, >, & and quotes in formulas such as "<=" or "&&" from breaking the
        ' XML.
        Return "<Variable Name=""" & name & """><Formula>" & Security.SecurityElement.Escape(formula) & "</Formula></Variable>"
    End Function

    <Fact>
    Sub FieldsFormulasAndLineItems()
        Dim formulas = New Dictionary(Of String, String) From {
            {"Add", "[Header,Total]+2.5"}, {"LeftToRight", "[Header,Total]*2-5"}, {"ByZero", "[Header,Total]/0"},
            {"Divide", "[Header,Total]/4"}, {"Join", "[Header,Customer]+"" is here"""},
            {"NumGt", "[Header,Total]>9"}, {"NumLt", "[Header,Total]<9"}, {"NumLe", "[Header,Total]<=12.5"},
            {"NumGe", "[Header,Total]>=13"}, {"NumEq", "[Header,NumLines]=3"},
            {"TxtEq", "[Header,Customer]=""Bob Smith"""}, {"TxtLt", "[Header,Customer]<""Carl"""}, {"TxtGt", "[Header,Customer]>""Carl"""},
            {"TxtGe", "[Header,Customer]>=""bob"""}, {"TxtLe", "[Header,Customer]<=""Bob"""},
            {"And", "([Header,Total]>10)&&([Header,NumLines]=2)"}, {"Or", "([Header,Total]>10)||([Header,NumLines]=2)"},
            {"Quoted", """10""+[Header,Total]"}, {"Code", """A""+{33}"}, {"EmptyGroup", """A""+("""")"},
            {"Right", "[Header,Customer,3,R]"}, {"Left", "[Header,Customer,3]"}, {"Current", "[CurrentLineItem,Description]"}}
        Dim expected = New Dictionary(Of String, String) From {
            {"Add", "15.00"}, {"LeftToRight", "20.00"}, {"ByZero", "0"}, {"Divide", "3.125"}, {"Join", "Bob Smith is here"},
            {"NumGt", "1"}, {"NumLt", "0"}, {"NumLe", "1"}, {"NumGe", "0"}, {"NumEq", "1"},
            {"TxtEq", "1"}, {"TxtLt", "1"}, {"TxtGt", "0"}, {"TxtGe", "1"}, {"TxtLe", "0"},
            {"And", "0"}, {"Or", "1"}, {"Quoted", "1012.50"}, {"Code", "A!"}, {"EmptyGroup", "A"},
            {"Right", "ith"}, {"Left", "Bob"}, {"Current", "Scone"}}
        Dim variables = "", elements = ""
        ' Each variable gets a Label element of the same name in section Variable, so Ctl(key)
        ' finds its result.
        For Each v In formulas
            variables &= Variable(v.Key, v.Value)
            elements &= Element("Label", "Variable", v.Key)
        Next
        ' PAYMENTLOOP1 reads the first loop's Amount (10.00) and PAYMENTLOOP2 the second's Name
        ' (Card). PAYMENTLOOP3 has no loop, so its text comes out "" with the "x" prefix dropped
        ' as well.
        elements &= Element("Label", "Header", "Customer", "Customer: ") & Element("Label", "PAYMENTLOOP1", "Amount", "Paid ") &
            Element("Label", "PAYMENTLOOP2", "Name") & Element("Label", "PAYMENTLOOP3", "Amount", "x") &
            Element("ListBox", "LineItem", "Description", "", "<NumRows>2</NumRows>")
        Sign.NewFolder()
        ' No data file is written here; the text goes straight to UpdateKSDataportDisplay, so no
        ' timer or priming is involved.
        Dim f = Sign.Start(Panel(elements, variables))
        Try
            Dim text = Data.Replace("CurrentLineNum=1", "CurrentLineNum=3")
            UpdateKSDataportDisplay(1, text)
            For Each v In expected
                Assert.True(v.Value = Ctl(v.Key).Text, v.Key & ": " & Ctl(v.Key).Text)
            Next
            Assert.Equal("Customer: Bob Smith", Ctl("Customer").Text)
            Assert.Equal("Paid 10.00", Ctl("Amount", "PAYMENTLOOP1").Text)
            Assert.Equal("", Ctl("Amount", "PAYMENTLOOP3").Text)
            Assert.Equal("Card", Ctl("Name").Text)
            ' three lines in two rows: the current line stays on the list
            Dim list = CType(Ctl("Description"), KSListBox)
            ' Three items and two rows, with the current item 3: the list scrolls to Tea and
            ' Scone, and the current line sits on row 2.
            Assert.Equal({"Tea", "Scone"}, {list.ListText(1), list.ListText(2)})
            Assert.Equal(2, list.LineNum)
            ' Back to CurrentLineNum=1: the list returns to Coffee and Tea, with row 1 current.
            UpdateKSDataportDisplay(1, Data)
            Assert.Equal({"Coffee", "Tea"}, {list.ListText(1), list.ListText(2)})
            Assert.Equal(1, list.LineNum)
        Finally
            Sign.Close(f)
        End Try
    End Sub

    Function Vis() As String
        ' Joins the four panels' Visible values into one string such as "FalseTrueFalseFalse",
        ' which also serves as the failure message.
        Return gPanels(1).Visible & gPanels(2).Visible & gPanels(3).Visible & gPanels(4).Visible
    End Function
    <Fact>
    Sub RestrictionsShowAndHidePanels()
        ' The times argument is pasted in as raw attribute text (MinSeconds or MaxSeconds); the
        ' formula is escaped.
        Dim restriction = Function(action As String, formula As String, times As String) "<Restriction Action=""" & action & """ " & times &
                              "><Formula>" & Security.SecurityElement.Escape(formula) & "</Formula></Restriction>"
        Dim label = Element("Label", "Header", "Total")
        Sign.NewFolder()
        ' Panel 1 shows when Total>100 and panel 2 hides then. Panel 3 shows for customer Bob
        ' Smith, held for at least 3 s. Panel 4 shows while Total>10, for at most 3 s.
        Dim f = StartOnData(Panel(label, , restriction("Show", "[Header,Total]>100", "")) &
                            Panel(label, , restriction("Hide", "[Header,Total]>100", "")) &
                            Panel(label, , restriction("Show", "[Header,Customer]=""Bob Smith""", "MinSeconds=""3""")) &
                            Panel(label, , restriction("Show", "[Header,Total]>10", "MaxSeconds=""3""")))
        Try
            ' until the file is read, the formulas see no data: the Show panels are hidden
            Assert.Equal("FalseTrueFalseFalse", Vis())
            ' The start only primed, so this second write is what makes the formulas see data.
            WriteData(Data)
            Assert.True(Sign.WaitFor(Function() gPanels(3).Visible, 3000), Vis())
            Assert.False(gPanels(1).Visible, Vis())
            Assert.True(gPanels(2).Visible, Vis())
            Assert.True(gPanels(4).Visible, Vis())
            ' Now Total is 200 and the customer is Al: panel 1 shows and panel 2 hides. Panel 3's
            ' formula turns false. Panel 4's stays true, since 200>10.
            WriteData(Data.Replace("12.50", "200").Replace("Bob Smith", "Al"))
            Assert.True(Sign.WaitFor(Function() gPanels(1).Visible, 3000))
            Assert.False(gPanels(2).Visible, Vis())
            Assert.True(gPanels(3).Visible, Vis()) ' false now, but held for MinSeconds
            Assert.True(gPanels(4).Visible, Vis())
            ' no more writes: MinSeconds runs out, and MaxSeconds passes since the last true formula
            Assert.True(Sign.WaitFor(Function() Not gPanels(3).Visible AndAlso Not gPanels(4).Visible, 6000))
            Assert.True(gPanels(1).Visible)
        Finally
            Sign.Close(f)
        End Try
    End Sub
End Class
