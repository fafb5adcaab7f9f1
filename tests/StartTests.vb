''' <summary>
''' Drives the program's start through Run, with the saved settings removed beforehand, and checks
''' the startup messages, the values the form shows and the settings left behind afterwards.
''' </summary>
Public Class StartTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this clearing runs before every test and no
    ''' stored version carries over into the next one.
    ''' </summary>
    Public Sub New()
        ClearSettings()
    End Sub

    <Fact>
    Public Sub FirstStartMakesTheSettingsAndShowsTheStraightLineDefaults()
        Dim shown As String = ""

        Run(Sub(form)
                ' Joins the three shown values with "|" so one assertion checks them all.
                shown = form.CboDustType.Text & "|" & form.UdSampleTime.Value & "|" & Find(Of TextBox)(form, "TxtStdDust_2").Text
            End Sub)

        Assert.Equal({"初回起動のため、設定を作成します。", "設定の作成が完了しました。"}, Messages)
        Assert.Equal("直線|10|0.000", shown)
        Assert.Equal("0.01", GetSetting("PS_DSP", "SYSTEM", "Version"))
    End Sub

    <Fact>
    Public Sub AnotherVersionRebuildsTheSettingsKeepingTheirValues()
        ' A stored version other than the 0.01 checked afterwards leads to the rebuild messages
        ' instead of the first-start ones.
        SaveSetting("PS_DSP", "SYSTEM", "Version", "0.00")
        SaveSetting("PS_DSP", "SYSTEM", "DustType", "3")
        SaveSetting("PS_DSP", "SYSTEM", "StdDust2", "0.5")

        Run(Sub(form)
                Assert.Equal("3点折れ線", form.CboDustType.Text)
                Assert.Equal("0.500", Find(Of TextBox)(form, "TxtStdDust_2").Text)
                Assert.Equal("500", Find(Of Label)(form, "LblStdDust_2").Text)
            End Sub)

        Assert.Equal({"バージョンが異なるため、設定を再構築します。", "設定の再構築が完了しました。"}, Messages)
        Assert.Equal("0.01", GetSetting("PS_DSP", "SYSTEM", "Version"))
    End Sub

    <Fact>
    Public Sub PersonIsReadAtStartAndDateAndPersonAreWrittenOnClose()
        SaveSetting("DS-DSP", "Settings", "Person", "山田")

        Run(Sub(form) Assert.Equal("山田", SetData.Person))

        Assert.Equal(SetData.CalibrateDate, GetSetting("DS-DSP", "Settings", "Date"))
        ' The saved date is a string, so only its day part is compared with today.
        Assert.Equal(Today, CDate(SetData.CalibrateDate).Date)
        Assert.Equal("山田", GetSetting("DS-DSP", "Settings", "Person"))
    End Sub
End Class
