Imports Infragistics.Win.UltraWinStatusBar

' The controls share one message loop, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the library does, each through InfoSys_uc and JF_InfoSys as an application uses them.
''' </summary>
Public Class InfoSysTests

#Region "helpers"

    ''' <summary>
    ''' Shows a new form holding one InfoSys_uc and pumps messages once, so the panel and its child
    ''' controls have handles before a test uses them. The caller owns the form and reaches it again
    ''' through FindForm.
    ''' </summary>
    Private Shared Function ShowPanel() As InfoSys_uc
        Dim form As New Form()
        Dim panel As New InfoSys_uc() With {.Dock = DockStyle.Fill}
        form.Controls.Add(panel)
        form.Show()
        Application.DoEvents()
        Return panel
    End Function

    ''' <summary>
    ''' Shows an InfoSys_uc on a form, runs the test on it and closes the form.
    ''' </summary>
    Private Shared Sub OnShownPanel(test As Action(Of InfoSys_uc))
        ' The form is disposed in Finally, so a failing assertion still closes it and the next
        ' test starts with no window left on the shared message loop.
        Dim panel As InfoSys_uc = ShowPanel()
        Try
            test(panel)
        Finally
            panel.FindForm().Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the message loop until the condition holds, five seconds at most.
    ''' </summary>
    Private Shared Function PumpUntil(condition As Func(Of Boolean)) As Boolean
        ' Each pass pumps messages and then sleeps 10 ms, which lets the print timer's BeginInvoke
        ' calls run on this thread. The condition's last value is returned rather than whether
        ' time ran out, so a caller can assert on it.
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Not condition() AndAlso watch.ElapsedMilliseconds < 5000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return condition()
    End Function

#End Region

    <Fact>
    Public Sub ShowsTheLogAboveTheSevenPanelStatusBar()
        OnShownPanel(Sub(panel)
            Dim bar As UltraStatusBar = panel.InfoSys_UltraStatusBar
            ' The log must lie wholly above the status bar: its bottom edge is at or above the
            ' bar's top.
            Assert.True(bar.IsHandleCreated AndAlso bar.Visible AndAlso panel.InfoSys_TextBox.Visible)
            Assert.True(panel.InfoSys_TextBox.Bottom <= bar.Top)
            Assert.Equal("TextBox", panel.InfoSys_TextBox.Name)
            ' Each panel is named by its Key, by its text for a keyless text panel, or else by its
            ' style. This fixes the seven panels left to right, which the later index checks rely
            ' on: 1 is CurrActionInfo, 3 is CurrActionStatus, 4 is Progress and 5 is Date.
            Assert.Equal("Aktion:|CurrActionInfo|status:|CurrActionStatus|Progress|Date|Time",
                         String.Join("|", bar.Panels.Select(Function(p) If(p.Key <> "", p.Key, If(p.Style = PanelStyle.Text, p.Text, p.Style.ToString())))))
            Assert.Same(bar, panel.InfoSys_UltraStatusBar)
            ' Two info systems made on the same panel report the same status bar object.
            Assert.Same(New JF_InfoSys(panel).StatusBar, New JF_InfoSys(panel).StatusBar)
        End Sub)
    End Sub

    <Fact>
    Public Sub AttachesToThePanelAndKeepsTheDebugSettings()
        OnShownPanel(Sub(panel)
            Dim sys As New JF_InfoSys(panel)
            ' Construction stores the new info system in the panel's InfosysObj, and a later
            ' construction replaces it, as the check with a 100 ms timer shows.
            Assert.Same(sys, panel.InfosysObj)
            Assert.NotNull(sys.DebugSettings)
            Assert.True(panel.InfoSys_TextBox.AcceptsReturn)
            Assert.False(panel.InfoSys_TextBox.WordWrap)
            Assert.Same(New JF_InfoSys(panel, 100), panel.InfosysObj)
            ' The same settings object is kept whether it is passed typed or as Object. CObj picks
            ' the Object overload.
            Dim settings As New JF.Tools.JF_Appl_DebugSetting_cls()
            Assert.Same(settings, New JF_InfoSys(panel, settings).DebugSettings)
            Assert.Same(settings, New JF_InfoSys(panel, CObj(settings), 100).DebugSettings)
            Assert.Same(settings, panel.InfosysObj.DebugSettings)
        End Sub)
    End Sub

    <Fact>
    Public Sub AttachesToALooseStatusBarAndTextBox()
        ' No host panel is involved, so each construction makes its own default debug settings
        ' object, which NotSame checks.
        Using bar As New UltraStatusBar(), box As New TextBox()
            Dim first As New JF_InfoSys(bar, box)
            Dim second As New JF_InfoSys(bar, box, 100)
            Assert.Same(bar, first.StatusBar.UltraStatusBar)
            Assert.True(box.AcceptsReturn)
            first.TextBoxWrapper.Text = "lose"
            Assert.Equal("lose", box.Text)
            Assert.NotNull(first.DebugSettings)
            Assert.NotSame(first.DebugSettings, second.DebugSettings)
            Dim settings As New JF.Tools.JF_Appl_DebugSetting_cls()
            Assert.Same(settings, New JF_InfoSys(bar, box, settings).DebugSettings)
        End Using
    End Sub

    <Fact>
    Public Sub PrintsLinesFromTwoThreadsInOrderEachOnce()
        OnShownPanel(Sub(panel)
            ' Print only queues the line, so lines reach the text box on later ticks of this 100
            ' ms timer.
            Dim log As IInfoSysPanel = New JF_InfoSys(panel, 100)
            Dim writers As Threading.Thread() = {"a", "b"}.Select(Function(name) New Threading.Thread(
                Sub()
                    For i As Integer = 1 To 50
                        log.Print(name & i)
                    Next
                End Sub)).ToArray()
            ' Both writers are joined before pumping, so all 100 lines are queued first. The two
            ' threads may interleave, but each thread's own lines must keep their order.
            Array.ForEach(writers, Sub(writer) writer.Start())
            Array.ForEach(writers, Sub(writer) writer.Join())
            Dim lines As Func(Of String()) = Function() panel.InfoSys_TextBox.Text.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            ' Waits for at least 100 non-empty lines, pumps once more, and then requires exactly
            ' 100, so a batch appended twice would fail.
            Assert.True(PumpUntil(Function() lines().Length >= 100))
            Application.DoEvents()
            Assert.Equal(100, lines().Length)
            For Each name As String In {"a", "b"}
                ' The prefix picks one writer's lines, and they must be exactly name1 to name50 in
                ' order, each once.
                Assert.Equal(Enumerable.Range(1, 50).Select(Function(i) name & i), lines().Where(Function(line) line.StartsWith(name)))
            Next
        End Sub)
    End Sub

    <Fact>
    Public Sub ShowsTheCurrentActionAndItsStatus()
        OnShownPanel(Sub(panel)
            Dim bar As StatusBarControlWrapper(Of InfragisticsUltraStatusBarControlWrapper) = New JF_InfoSys(panel).StatusBarWrapper
            ' The status text and colour are read back by key, which shows that index 3 reaches
            ' the CurrActionStatus panel.
            bar.SetPanelText(1, "Laden")
            bar.SetPanelText(3, "läuft")
            bar.SetPanelBackColor(3, Color.Red)
            Assert.Equal("Laden", bar.GetPanelText(1))
            Assert.Equal("läuft", panel.InfoSys_UltraStatusBar.Panels("CurrActionStatus").Text)
            Assert.Equal(Color.Red, panel.InfoSys_UltraStatusBar.Panels("CurrActionStatus").Appearance.BackColor)
        End Sub)
    End Sub

    <Fact>
    Public Sub ShowsProgressValuesAndLabel()
        OnShownPanel(Sub(panel)
            Dim bar As StatusBarControlWrapper(Of InfragisticsUltraStatusBarControlWrapper) = New JF_InfoSys(panel).StatusBarWrapper
            bar.SetProgressValue(40)
            Dim value, minValue, maxValue, stepWidth As Integer
            bar.GetProgressValues(value, minValue, maxValue, stepWidth)
            ' A fresh panel runs from 0 to 100, has a marquee step width of 10 and hides its
            ' label.
            Assert.Equal({40, 0, 100, 10}, {value, minValue, maxValue, stepWidth})
            Assert.False(bar.ProgressPanelLabelIsVisible)
            bar.ProgressPanelLabelIsVisible = True
            Assert.True(panel.InfoSys_UltraStatusBar.Panels("Progress").ProgressBarInfo.ShowLabel)
        End Sub)
    End Sub

    <Fact>
    Public Sub MarqueeStepsByTenAndStartsAgainAtTheMinimum()
        OnShownPanel(Sub(panel)
            ' Trace of the 200 ms timer with step 10, starting at 70: 80, 90 and 100 each fit. At
            ' 100, 100 + 10 = 110 exceeds the maximum, so the value restarts at the minimum 0 and
            ' then steps to 10.
            Dim sys As New JF_InfoSys(panel, 200)
            Dim progress As ProgressBarInfo = panel.InfoSys_UltraStatusBar.Panels("Progress").ProgressBarInfo
            progress.Value = 70
            Dim seen As New List(Of Integer) From {70}
            sys.ProgressMarquee = True
            PumpUntil(Function()
                          ' The pump polls far faster than the timer ticks, so only changes are
                          ' recorded.
                          If progress.Value <> seen.Last() Then seen.Add(progress.Value)
                          Return seen.Count >= 6
                      End Function)
            Assert.Equal({70, 80, 90, 100, 0, 10}, seen)
            sys.ProgressMarquee = False
            ' With the marquee off, a wait of more than two ticks must leave the value where it
            ' stopped.
            Dim stopped As Integer = progress.Value
            Threading.Thread.Sleep(500)
            Application.DoEvents()
            Assert.Equal(stopped, progress.Value)
        End Sub)
    End Sub

    <Fact>
    Public Sub ArrangesTheStatusPanels()
        OnShownPanel(Sub(panel)
            Dim bar As StatusBarControlWrapper(Of InfragisticsUltraStatusBarControlWrapper) = New JF_InfoSys(panel).StatusBarWrapper
            ' Hiding panel 4 (Progress) must not hide panel 5 (Date).
            bar.SetPanelIsVisible(4, False)
            Assert.False(bar.GetPanelIsVisible(4))
            Assert.True(bar.GetPanelIsVisible(5))
            ' The wrapper converts sizing modes by number, so all four names must match those of
            ' the bar's PanelSizingMode.
            For Each mode As StatusBarPanelSizingMode In [Enum].GetValues(GetType(StatusBarPanelSizingMode))
                bar.SetPanelSizingMode(1, mode)
                Assert.Equal(mode.ToString(), panel.InfoSys_UltraStatusBar.Panels(1).SizingMode.ToString())
            Next
        End Sub)
    End Sub

    <Fact>
    Public Sub SwapsTheStatusBar()
        OnShownPanel(Sub(panel)
            Dim sys As New JF_InfoSys(panel)
            Dim firstWrapper As StatusBarControlWrapper(Of InfragisticsUltraStatusBarControlWrapper) = sys.StatusBarWrapper
    #Disable Warning BC40000 ' the legacy property is what is tested here
            ' Assigning the bar that is already wrapped keeps the existing wrapper. A different
            ' bar gets a new one.
            sys.StatusBar_UltraStatusbar = panel.InfoSys_UltraStatusBar
            Assert.Same(firstWrapper, sys.StatusBarWrapper)
            Using other As New UltraStatusBar()
                sys.StatusBar_UltraStatusbar = other
    #Enable Warning BC40000
                Assert.Same(other, sys.StatusBar.UltraStatusBar)
                Assert.NotSame(firstWrapper, sys.StatusBarWrapper)
                Dim third As New InfragisticsUltraStatusBarControlWrapper(other)
                ' TStatusBar is InfragisticsUltraStatusBarControlWrapper here, so the setter wraps
                ' this object, and it becomes the new wrapper's ControlInstance.
                sys.StatusBar = third
                Assert.Same(third, sys.StatusBarWrapper.ControlInstance)
            End Using
        End Sub)
    End Sub

    <Fact>
    Public Sub NamesTheLog()
        ' OnShownPanel is not used, because the name is read again after the form is disposed.
        Dim panel As InfoSys_uc = ShowPanel()
        ' The name set before construction goes to the text box. Clearing SyslogFile_NE afterwards
        ' empties the property but leaves the box named Protokoll.
        panel.SyslogFile_NE = "Protokoll"
        Dim box As TextBoxControlWrapper(Of TextBox) = New JF_InfoSys(panel).TextBoxWrapper
        panel.SyslogFile_NE = ""
        Assert.Equal("", panel.SyslogFile_NE)
        Assert.Equal("Protokoll", panel.InfoSys_TextBox.Name)
        panel.SyslogFile_NE = "Neu"
        Assert.Equal("Neu", box.GetName(box.ControlInstance))
        panel.FindForm().Dispose()
        ' Once the form is disposed, GetName reports Protokoll rather than the later name Neu.
        Assert.Equal("Protokoll", box.GetName(box.ControlInstance))
    End Sub

    <Fact>
    Public Sub EditsTheLogTextAndCountsOnlyWhatItAppends()
        OnShownPanel(Sub(panel)
            Dim box As TextBoxControlWrapper(Of TextBox) = New JF_InfoSys(panel).TextBoxWrapper
            box.AppendText("alt")
            ' Assigning Text replaces the earlier append, so the count is "abc" plus "de", 3 + 2 =
            ' 5.
            box.Text = "abc"
            box.AppendText("de")
            Assert.Equal("abcde", box.Text)
            Assert.Equal(5, box.EstimatedTextLength)
            ' Text typed straight into the box counts in TextLength (5 + 5 = 10) but not in
            ' EstimatedTextLength, which follows only the wrapper's own writes.
            panel.InfoSys_TextBox.AppendText("typed")
            Assert.Equal(10, box.TextLength)
            Assert.Equal(5, box.EstimatedTextLength)
            box.Clear()
            Assert.Equal(0, box.EstimatedTextLength + box.TextLength)
            box.BackColor = Color.Azure
            box.ForeColor = Color.Navy
            Assert.Equal({Color.Azure, Color.Navy}, {panel.InfoSys_TextBox.BackColor, panel.InfoSys_TextBox.ForeColor})
            box.SetTag(box.ControlInstance, "tag")
            Assert.Equal("tag", box.GetTag(box.ControlInstance))
            box.ForceRedraw()
        End Sub)
    End Sub

    <Fact>
    Public Sub KeepsGoingOnceThePanelIsClosed()
        ' The wrappers are taken first and the form is disposed next, so every call below runs
        ' against disposed controls and must return without raising.
        Dim panel As InfoSys_uc = ShowPanel()
        Dim sys As New JF_InfoSys(panel, 50)
        Dim box As TextBoxControlWrapper(Of TextBox) = sys.TextBoxWrapper
        Dim bar As StatusBarControlWrapper(Of InfragisticsUltraStatusBarControlWrapper) = sys.StatusBarWrapper
        panel.FindForm().Dispose()

        Dim ran As Boolean = False
        Dim mark As Action = Sub() ran = True
        ' On disposed controls, BeginInvoke returns an already completed result and Invoke returns
        ' Nothing, and neither runs the delegate, so ran stays False.
        Assert.True(box.BeginInvoke(box.ControlInstance, mark).IsCompleted)
        Assert.True(bar.BeginInvoke(bar.ControlInstance, mark).IsCompleted)
        Assert.Null(box.Invoke(box.ControlInstance, mark))
        Assert.Null(bar.Invoke(bar.ControlInstance, mark))
        Assert.False(ran)
        ' Both report that no invoke is required, so RunOnControlThread would call its method
        ' directly on the timer thread.
        Assert.False(box.GetInvokeRequired(box.ControlInstance) OrElse bar.GetInvokeRequired(bar.ControlInstance))

        box.SetupDefault()
        box.BackColor = box.ForeColor
        box.Text = "x"
        box.AppendText("y")
        box.SetTag(box.ControlInstance, "tag")
        box.ForceRedraw()
        box.Clear()
        ' Writes after disposal have no effect: reads give empty text, zero lengths and no tag.
        Assert.Equal("", box.Text)
        Assert.Equal(0, box.TextLength + box.EstimatedTextLength)
        Assert.Null(box.GetTag(box.ControlInstance))

        bar.SetPanelText(1, "x")
        bar.SetPanelIsVisible(1, True)
        bar.SetPanelSizingMode(1, StatusBarPanelSizingMode.Spring)
        bar.SetPanelBackColor(1, Color.Red)
        bar.SetProgressValue(50)
        bar.ProgressPanelLabelIsVisible = True
        bar.ProgressBarMarqueeLoopStarted()
        bar.SetTag(bar.ControlInstance, "tag")
        bar.ForceRedraw()
        Assert.Equal("", bar.GetPanelText(1))
        Assert.False(bar.GetPanelIsVisible(1) OrElse bar.ProgressPanelLabelIsVisible)
        Assert.Null(bar.GetTag(bar.ControlInstance))
        Assert.Equal("UltraStatusBar", bar.GetName(bar.ControlInstance))
        ' Preset values show that GetProgressValues leaves its ByRef arguments untouched once the
        ' bar is gone.
        Dim value As Integer = 7, minValue As Integer = 8, maxValue As Integer = 9, stepWidth As Integer = 10
        bar.GetProgressValues(value, minValue, maxValue, stepWidth)
        Assert.Equal({7, 8, 9, 10}, {value, minValue, maxValue, stepWidth})

        ' The 50 ms timer ticks several times during the 300 ms sleep, with a queued line and the
        ' marquee on, against disposed controls. The test only needs this to run through without
        ' an exception.
        sys.ProgressMarquee = True
        sys.Print("after close")
        Threading.Thread.Sleep(300)
        Application.DoEvents()
    End Sub

End Class
