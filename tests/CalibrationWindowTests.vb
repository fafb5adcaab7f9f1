''' <summary>
''' Drives the dust calibration window through its controls and checks what it shows, what it keeps
''' in the registry and which message boxes it raises. xUnit builds a new instance per test, so the
''' constructor's ClearSettings runs before each test. Within one test, a second Run starts from
''' whatever the first Run left stored, which is how keeping a setting for the next start is
''' checked.
''' </summary>
Public Class CalibrationWindowTests
    Public Sub New()
        ClearSettings()
    End Sub

    <Fact>
    Public Sub LineTypeEnablesItsRowsAndIsKeptForTheNextStart()
        Dim enabled As String = ""

        Run(Sub(form)
                form.CboDustType.SelectedIndex = 2
                ' Builds one character per row, 1 when its start button is enabled; index 2 gives
                ' four rows, where the tests below show index 1 giving three and index 0 two.
                enabled = String.Join("", Enumerable.Range(1, 6).Select(Function(i) If(Find(Of Button)(form, "BtnStartStop_" & i).Enabled, "1", "0")))
            End Sub)
        Run(Sub(form) Assert.Equal("2点折れ線", form.CboDustType.Text))

        Assert.Equal("111100", enabled)
    End Sub

    <Fact>
    Public Sub ChangedSampleTimeIsKeptForTheNextStart()
        Run(Sub(form)
                form.UdSampleTime.Focus()
                form.UdSampleTime.Value = 20
                ' Focus moves on after the change, as when a user tabs out, before the window
                ' closes.
                form.SelectNextControl(form.UdSampleTime, True, True, True, True)
            End Sub)
        Run(Sub(form) Assert.Equal(20D, form.UdSampleTime.Value))
    End Sub

    <Fact>
    Public Sub ReferenceIsShownInMicrogramsAndTextIsRefused()
        Run(Sub(form)
                ' An entry of 0.25 mg/m³ shows as 250 µg/m³ in the label and is rewritten with
                ' three decimals in the box.
                TypeInto(form, "TxtStdDust_1", "0.25")
                Assert.Equal("250", Find(Of Label)(form, "LblStdDust_1").Text)
                Assert.Equal("0.250", Find(Of TextBox)(form, "TxtStdDust_1").Text)

                TypeInto(form, "TxtStdDust_1", "abc")
                ' Text that is no number keeps focus in the box instead of being taken.
                Assert.Same(Find(Of TextBox)(form, "TxtStdDust_1"), form.ActiveControl)
                Find(Of TextBox)(form, "TxtStdDust_1").Text = ""
            End Sub)
    End Sub

    <Fact>
    Public Sub MeasuredTitleOpensTheActiveRowsForTyping()
        Run(Sub(form)
                ' Measured values stay read-only until the title label is clicked; with the
                ' default straight line only rows 1 and 2 open.
                Assert.True(Find(Of TextBox)(form, "TxtDust_1").ReadOnly)
                Click(form.LblMeasureDustTitle)
                Assert.False(Find(Of TextBox)(form, "TxtDust_1").ReadOnly)
                Assert.False(Find(Of TextBox)(form, "TxtDust_2").ReadOnly)
                Assert.True(Find(Of TextBox)(form, "TxtDust_3").ReadOnly)
            End Sub)
    End Sub

    <Fact>
    Public Sub CalculateFitsTheStraightLineAndKeepsTheStoredReferences()
        ' References for points 2 and 3 are stored before the window opens; the asserts after the
        ' Run show that calculating leaves them unchanged.
        SaveSetting("PS_DSP", "SYSTEM", "StdDust2", "0.5")
        SaveSetting("PS_DSP", "SYSTEM", "StdDust3", "1")

        Run(Sub(form)
                Click(form.LblMeasureDustTitle)
                TypeInto(form, "TxtDust_1", "20")
                TypeInto(form, "TxtDust_2", "270")
                form.BtnCal.PerformClick()

                ' Point 1's reference is 0 and point 2's is 0.5 mg/m³ = 500 µg/m³, so measured 20
                ' and 270 give a = 500 / (270 − 20) = 2 and b = 0 − 2 × 20 = −40.
                Assert.Contains("a1,2" & vbCrLf & "b1,-40" & vbCrLf & "D1,1000μg/㎥", form.TxtDustCoefs.Text)
                Assert.True(form.BtnFileSave.Enabled AndAlso form.BtnSet.Enabled AndAlso form.BtnOK.Enabled)
            End Sub)
        Assert.Equal("0.5", GetSetting("PS_DSP", "SYSTEM", "StdDust2"))
        Assert.Equal("1", GetSetting("PS_DSP", "SYSTEM", "StdDust3"))
        Assert.Empty(Messages.Skip(2))
    End Sub

    <Fact>
    Public Sub BrokenLineSegmentsEndAtTheMeasuredValueAndTheLastAt1000()
        Run(Sub(form)
                form.CboDustType.SelectedIndex = 1
                TypeInto(form, "TxtStdDust_2", "0.5")
                TypeInto(form, "TxtStdDust_3", "1")
                Click(form.LblMeasureDustTitle)
                TypeInto(form, "TxtDust_1", "20")
                TypeInto(form, "TxtDust_2", "270")
                TypeInto(form, "TxtDust_3", "770")
                form.BtnCal.PerformClick()

                ' Segment 2 runs from (270, 500) to (770, 1000), so a = 500 / 500 = 1 and b = 500
                ' − 270 = 230; segment 1 ends at its upper measured value, 270, and the last
                ' segment at 1000.
                Assert.Contains("a1,2" & vbCrLf & "b1,-40" & vbCrLf & "D1,270μg/㎥" & vbCrLf & "a2,1" & vbCrLf & "b2,230" & vbCrLf & "D2,1000μg/㎥", form.TxtDustCoefs.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub CalculateRefusesAnUnsampledPointAndReferencesThatDoNotRise()
        Run(Sub(form)
                Click(form.LblMeasureDustTitle)
                TypeInto(form, "TxtDust_1", "20")
                ' Only point 1 has a value, which raises the unsampled-point message.
                form.BtnCal.PerformClick()
                TypeInto(form, "TxtDust_2", "270")
                ' Both values are present now, but the references do not rise, so the order
                ' message follows; the third calculation fails the same way.
                form.BtnCal.PerformClick()
                ' The point that a wider line type adds has no reference shown yet.
                TypeInto(form, "TxtStdDust_2", "0.5")
                form.CboDustType.SelectedIndex = 1
                TypeInto(form, "TxtDust_3", "770")
                form.BtnCal.PerformClick()

                ' After these failures no coefficients are shown and Set stays disabled.
                Assert.Equal("", form.TxtDustCoefs.Text)
                Assert.False(form.BtnSet.Enabled)
            End Sub)
        Assert.Equal({"サンプリングしていないポイントがあります。", "基準粉塵はポイント1から順に大きな値を設定して下さい。", "基準粉塵はポイント1から順に大きな値を設定して下さい。"}, Messages.Skip(2))
    End Sub

    <Fact>
    Public Sub NewSampleAsksThenClearsTheMeasuredValues()
        Run(Sub(form)
                EnterStraightLine(form, "20", "270")
                ' A No leaves the measured values in place; the Yes below clears every row and
                ' resets the status text.
                Answers.Enqueue(MsgBoxResult.No)
                form.BtnNewSample.PerformClick()
                Assert.Equal("20", Find(Of TextBox)(form, "TxtDust_1").Text)

                Answers.Enqueue(MsgBoxResult.Yes)
                form.BtnNewSample.PerformClick()
                Assert.Equal("", Find(Of TextBox)(form, "TxtDust_1").Text)
                Assert.Equal("", Find(Of TextBox)(form, "TxtDust_2").Text)
                Assert.Equal("未サンプリング", form.LblMessage.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub FileSaveWritesTheResultAndRemembersTheFolder()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        ' The file goes to this path, and its folder, with a trailing backslash, is remembered
        ' under PS_DSP as DataSaveFolder.
        SavePath = folder & "\result.csv"

        Run(Sub(form)
                EnterStraightLine(form, "20", "270")
                form.BtnCal.PerformClick()
                form.BtnFileSave.PerformClick()
            End Sub)

        Assert.Contains("a1,2" & vbCrLf & "b1,-40", IO.File.ReadAllText(IO.Path.Combine(folder, "result.csv")))
        Assert.Equal(folder & "\", GetSetting("PS_DSP", "SYSTEM", "DataSaveFolder"))
        Assert.Equal("ファイルを保存しました。", Messages.Last())
        IO.Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub FileSaveCancelShowsTheCancelMessage()
        Run(Sub(form)
                EnterStraightLine(form, "20", "270")
                form.BtnCal.PerformClick()
                form.BtnFileSave.PerformClick()
            End Sub)
        Assert.Equal("ファイルの保存を中止しました。", Messages.Last())
    End Sub

    <Fact>
    Public Sub OkClosesTheWindowAndCancelAsksFirst()
        Dim closedByCancel As Boolean

        Run(Sub(form)
                ' The No leaves the window open so that Cancel can ask again; the Yes then closes
                ' it.
                Answers.Enqueue(MsgBoxResult.No)
                form.BtnCancel.PerformClick()
                Answers.Enqueue(MsgBoxResult.Yes)
                form.BtnCancel.PerformClick()
                closedByCancel = form.IsDisposed
            End Sub)
        Run(Sub(form)
                EnterStraightLine(form, "20", "270")
                form.BtnCal.PerformClick()
                form.BtnOK.PerformClick()
                Assert.True(form.IsDisposed)
            End Sub)

        Assert.True(closedByCancel)
        ' Exactly two questions, both from Cancel, so OK closes the window without asking.
        Assert.Equal(2, Messages.Where(Function(m) m = "粉塵校正を中止しますか？").Count())
    End Sub

    <Fact>
    Public Sub OperatorNameConfirmedWithEnterJoinsTheListOnce()
        Run(Sub(form)
                form.CboOperatorName.Focus()
                ' Typed with surrounding spaces, the name is kept trimmed and joins the list only
                ' once, although Enter confirms it twice and the first Enter moves focus to the
                ' memo.
                form.CboOperatorName.Text = " 山田 "
                PressEnter(form.CboOperatorName)
                Assert.Same(form.TxtMemo, form.ActiveControl)
                form.CboOperatorName.Focus()
                PressEnter(form.CboOperatorName)

                Assert.Equal({"山田"}, form.CboOperatorName.Items.Cast(Of String)())
                Assert.Equal("山田", form.CboOperatorName.SelectedItem)
            End Sub)
    End Sub
End Class
