''' <summary>
''' Runs sampling and coefficient writing in the calibration window against the FTD2XX module's
''' sensor. That sensor answers each RMD with the next reading listed in FTD2XX_DUST and is absent
''' while the variable is unset. Console output is captured so the tests can check the frames sent
''' and the replies. Watch plays a user who looks at the window, or clicks in it, while a run is in
''' progress.
''' </summary>
Public Class SamplingTests
    Implements IDisposable

    Private ReadOnly Sensor As New IO.StringWriter
    Private ReadOnly Output As IO.TextWriter = Console.Out

    Public Sub New()
        ClearSettings()
        ' Each point samples for five seconds, and the sensor's readings alternate between 240 and
        ' 260 µg/m³.
        SaveSetting("PS_DSP", "SYSTEM", "DustSampleTime", "5")
        Environment.SetEnvironmentVariable("FTD2XX_DUST", "240,260")
        Console.SetOut(Sensor)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restoring the console and clearing both variables keeps one test's sensor out of the
        ' next test.
        Console.SetOut(Output)
        Environment.SetEnvironmentVariable("FTD2XX_DUST", Nothing)
        Environment.SetEnvironmentVariable("FTD2XX_EEPROM_ERROR", Nothing)
    End Sub

    ' Calls back every 100 ms while the steps run, as a person watching the window.
    Private Function Watch(ByVal look As Action) As Timer
        Dim watcher As New Timer With {.Interval = 100}
        AddHandler watcher.Tick, Sub() look()
        watcher.Start()
        ' Using disposes the returned timer once the click has returned.
        Return watcher
    End Function

    <Fact>
    Public Sub SamplingShowsTheReadingsThenTheirMean()
        Dim seen As New List(Of String)
        Dim progress As Integer

        Run(Sub(form)
                Dim box As TextBox = Find(Of TextBox)(form, "TxtDust_1")
                Using Watch(Sub()
                                seen.Add(box.Text)
                                progress = Math.Max(progress, form.PrgSampleTime.Value)
                            End Sub)
                    Find(Of Button)(form, "BtnStartStop_1").PerformClick()
                End Using

                ' Alternating 240 and 260 average 250, but an odd count shifts the mean: 240, 260,
                ' 240 gives about 246.7, hence the range.
                Assert.InRange(CInt(box.Text), 245, 255)
                Assert.Equal(Drawing.Color.LightGreen, Find(Of Label)(form, "lblPointNo_1").BackColor)
                Assert.Equal("ポイント1のサンプリングが終了しました。", form.LblMessage.Text)
            End Sub)

        Assert.Contains("240", seen)
        Assert.Contains("260", seen)
        ' While the watcher looks, the progress bar reaches at least 3 of the 5 seconds.
        Assert.InRange(progress, 3, 5)
        Assert.Contains("FTD2XX > <STX>0,0240", Sensor.ToString())
    End Sub

    <Fact>
    Public Sub TheSameButtonStopsTheRun()
        Run(Sub(form)
                Dim button As Button = Find(Of Button)(form, "BtnStartStop_1")
                Dim stopped As Boolean
                Using Watch(Sub()
                                ' Once the first reading has appeared, a second click on the same
                                ' button stops the run.
                                If Not stopped AndAlso Find(Of TextBox)(form, "TxtDust_1").Text <> "" Then
                                    stopped = True
                                    button.PerformClick()
                                End If
                            End Sub)
                    button.PerformClick()
                End Using

                Assert.Equal("サンプリングを中止しました。", form.LblMessage.Text)
                Assert.Equal("＞開始", button.Text)
                form.BtnCal.PerformClick()
            End Sub)

        ' A stopped point stays unsampled, so calculating afterwards refuses it.
        Assert.Equal({"サンプリングを中止しました。", "サンプリングしていないポイントがあります。"}, Messages.Skip(2))
    End Sub

    <Fact>
    Public Sub WithoutTheSensorThePointStaysUnsampled()
        Environment.SetEnvironmentVariable("FTD2XX_DUST", Nothing)

        Run(Sub(form)
                Find(Of Button)(form, "BtnStartStop_1").PerformClick()
                ' With no device, the status shows the communication-error text and the
                ' device-not-found box appears.
                Assert.Equal("通信エラー", form.LblMessage.Text)
                form.BtnCal.PerformClick()
            End Sub)

        Assert.Equal({"USBデバイスが見つかりません。" & vbCrLf & "センサーの接続を確認して下さい。", "サンプリングしていないポイントがあります。"}, Messages.Skip(2))
    End Sub

    <Fact>
    Public Sub SetWritesTheCoefficientsToTheSensor()
        Run(Sub(form)
                EnterStraightLine(form, "20", "270")
                form.BtnCal.PerformClick()
                form.BtnSet.PerformClick()
                ' The second Set finds no device and reports that instead of writing.
                Environment.SetEnvironmentVariable("FTD2XX_DUST", Nothing)
                form.BtnSet.PerformClick()
            End Sub)

        ' The frame holds type 0, then a 2.0000, b −40.0000 and D 1000 for segment 1, and zeros
        ' for segments 2 to 5.
        Assert.Contains("FTD2XX < <STX>WDC,0,2.0000,-40.0000,1000,0.0000,0.0000,0,0.0000,0.0000,0,0.0000,0.0000,0,0.0000,0.0000,0", Sensor.ToString())
        Assert.Equal({"粉塵補正係数をセンサーに設定しました。", "USBデバイスが見つかりません。" & vbCrLf & "センサーの接続を確認して下さい。"}, Messages.Skip(2))
    End Sub

    <Fact>
    Public Sub SetReportsASensorThatCannotStoreTheCoefficients()
        Dim ticks As Integer
        Environment.SetEnvironmentVariable("FTD2XX_EEPROM_ERROR", "1")

        Run(Sub(form)
                EnterStraightLine(form, "20", "270")
                form.BtnCal.PerformClick()
                ' Should the write be sent again and again, the sensor recovers after a second.
                Using Watch(Sub()
                                ticks += 1
                                ' Clears the EEPROM error after ten ticks of 100 ms, about one
                                ' second.
                                If ticks = 10 Then Environment.SetEnvironmentVariable("FTD2XX_EEPROM_ERROR", Nothing)
                            End Sub)
                    form.BtnSet.PerformClick()
                End Using
            End Sub)

        ' Exactly one WDC frame is sent: an EEPROM error answer is reported, not retried.
        Assert.Equal(1, Sensor.ToString().Split({"FTD2XX < <STX>WDC"}, StringSplitOptions.None).Length - 1)
        Assert.Equal({"粉塵補正係数の設定に失敗しました。"}, Messages.Skip(2))
    End Sub
End Class
