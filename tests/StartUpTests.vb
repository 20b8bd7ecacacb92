Imports AudioPrecision.API

''' <summary>
''' Checks which sequences start-up lists for the instrument, the instrument labels and Exit, then
''' calls ReadControlFile and AllModulesPresent directly on forms that are never shown.
''' </summary>
Public Class StartUpTests

    <Fact>
    Sub StartUpListsTheSequencesThatApplyAndTheInstrument()
        Dim form = Started.StartForm()
        Try
            ' The embedded control file's HDMI Loopback needs a board that the instrument lacks.
            Assert.Equal({"Analog Loopback", "Digital Loopback"}, Enumerable.Range(0, form.DataGridViewProjectList.Rows.Count).Select(Function(row) Cell(form, row, 0)))
            Assert.Equal("APx500 v6.1 Self Test", form.Text)
            Assert.Equal("6.1.3.217", form.labelSwVersion.Text)
            Assert.Equal("APx Stand-in + Bluetooth", form.labelHwModel.Text)
            Assert.Equal("SI-000042", form.labelSerialNumber.Text)
            Assert.True(form.RunTestsButton.Enabled)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Sub ExitClosesTheWindow()
        Dim form = Started.StartForm()
        ' PerformClick runs the Exit handler at once, so the form is already disposed on the next
        ' line.
        form.ExitButton.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Sub ReadControlFileReadsEveryKey()
        ' Lines are joined with vbLf. Trailing "#" comments and spaces are dropped, so "Run
        ' second.approjx  # the second" yields second.approjx. A Module line keeps its whole
        ' remainder as the criterion.
        Dim text = String.Join(vbLf,
            "# a comment",
            "Module AnalogGenerator DigitalIO>=2",
            "Run first.approjx",
            "Name First Sequence",
            "RequiresCables True",
            "Prompt Line one.",
            "Prompt Line two.",
            "CableCheck check.approjx",
            "LockTest Reference Lock",
            "Fail A: Level: 2: Upper AND B MEANS Both failed",
            "Line break",
            "Fail A: Level OR C: THD: 1: Other MEANS One failed",
            "Fail D: MEANS Ends with a divider",
            "Colour Blue",
            "",
            "Modules HDMI",
            "Run second.approjx  # the second")
        Dim projects As StartForm.ProjectStruct()
        ' The form is only constructed, so ReadControlFile works on the reader alone.
        Using form As New StartForm(), reader As New StreamReader(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(text)))
            ' A term that ends with its ":" divider once kept the split from ever ending.
            Assert.True(Task.Run(Sub() projects = form.ReadControlFile(reader)).Wait(5000))
        End Using

        Assert.Equal(2, projects.Length)
        Dim first = projects(0)
        Assert.Equal("AnalogGenerator DigitalIO>=2", first.Criterion)
        Assert.Equal("first.approjx", first.FileName)
        Assert.Equal("First Sequence", first.TextName)
        Assert.True(first.RequiresCables)
        ' Several Prompt lines are joined with vbCr.
        Assert.Equal("Line one." & vbCr & "Line two.", first.CablingPrompt)
        Assert.Equal("check.approjx", first.CableCheckProject)
        Assert.Equal({"Reference Lock"}, first.LockTests)

        ' The Line break line that follows this Fail line sets its LineBreakAfter.
        Dim both = first.FailMessages(0)
        Assert.Equal(("AND", "Both failed", True), (both.LogicOp, both.Message, both.LineBreakAfter))
        ' A fourth field narrows the term to one kind of failure; a bare term matches any.
        Dim term = both.TestResults(0)
        Assert.Equal(("A", "Level", "2", True, False, False), (term.SignalPath, term.Measurement, term.Channel, term.UpperLimitFail, term.LowerLimitFail, term.Invalid))
        term = both.TestResults(1)
        ' A term with only a path defaults its measurement and channel to ANY and keeps all three
        ' failure kinds on.
        Assert.Equal(("B", "ANY", "ANY", True, True, True), (term.SignalPath, term.Measurement, term.Channel, term.UpperLimitFail, term.LowerLimitFail, term.Invalid))

        Dim either = first.FailMessages(1)
        Assert.Equal(("OR", "One failed", False), (either.LogicOp, either.Message, either.LineBreakAfter))
        ' Any other fourth field leaves all three kinds of failure on.
        term = either.TestResults(1)
        Assert.Equal(("C", "THD", "1", True, True, True), (term.SignalPath, term.Measurement, term.Channel, term.UpperLimitFail, term.LowerLimitFail, term.Invalid))

        term = first.FailMessages(2).TestResults(0)
        ' With nothing after its divider, the measurement stays empty rather than becoming ANY.
        Assert.Equal(("D", ""), (term.SignalPath, term.Measurement))

        Assert.Equal("HDMI", projects(1).Criterion)
        Assert.Equal("second.approjx", projects(1).FileName)
        ' A project without a RequiresCables line leaves the flag False.
        Assert.False(projects(1).RequiresCables)
    End Sub

    <Fact>
    Sub AllModulesPresentChecksBoardsVersionsAndOptions()
        Using form As New StartForm()
            ' New reads the boards, revisions, options and APx1701 state from instrument.txt
            ' beside the program.
            form.APx = New APx500(True)
            ' Space-separated terms, with repeated spaces ignored, must all match: a board name,
            ' an APxOption name or APx1701.
            Assert.True(form.AllModulesPresent("AnalogGenerator  DigitalIO>=2 SW_BLUETOOTH_SEQUENCE APx1701"))
            ' A comparison tests the board's major revision: >2 fails while >=2 and <3 hold, so
            ' DigitalIO's revision is 2.
            Assert.False(form.AllModulesPresent("DigitalIO>2"))
            Assert.True(form.AllModulesPresent("DigitalIO<3"))
            Assert.False(form.AllModulesPresent("SW_BLUETOOTH_FILTERS"))
            ' One missing board fails the whole criterion even though AnalogGenerator is present.
            Assert.False(form.AllModulesPresent("AnalogGenerator HDMI"))
        End Using
    End Sub

End Class
