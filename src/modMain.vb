''' <summary>
''' Program entry, plus the calibration-screen settings kept under the DS-DSP registry key, which is
''' separate from the PS_DSP key read by modRegistry. Main loads both sets of settings, shows the
''' dust calibration form until it closes, then saves.
''' </summary>
Module modMain
    Public TimerIntervalCount As Short
    Public TimerTimeoutCount As Short
    Public CommTimeoutCount As Short
    Public Structure St_MeasureData
        Dim MeasureDate As String
        Dim MeasureTime As String
        Dim DataFlag As Short
        Dim Velo_V As Single
        Dim Temp_V As Single
    End Structure

    Dim RegKey As String

    ' 起動：設定を読込み、粉塵校正画面を閉じるまで表示して、終了時に保存する
    Public Sub Main()
        ' Sized before Load_Registry because Reg_Load_StdDust reads and writes elements 1 to 6 and
        ' uses their current values as defaults.
        ReDim SetData.StdDust_mg(6)
        Load_Registry()
        LoadData()
        Application.Run(FrmCal_Dust.DefInstance)
        SaveData()
    End Sub

    '******************************************************************************************************************
    ' レジストリからデータの読込みを行う
    '******************************************************************************************************************
    Public Sub LoadData()

        RegKey = "DS-DSP"

        ' レジストリ読込み

        ' 校正日付
        SetData.CalibrateDate = CStr(FrmCal_Dust.DefInstance.DateTimePicker.Value)
        ' 校正者
        SetData.Person = GetSetting(RegKey, "Settings", "Person", "")

    End Sub

    '******************************************************************************************************************
    ' レジストリにデータの保存を行う
    '******************************************************************************************************************
    ' レジストリ書込み
    '! --------------------------------------------------------------------------------
    '  ! @brief      入力値をレジストリに保存
    '-----------------------------------------------------------------------------------
    Public Sub SaveData()

        RegKey = "DS-DSP"

        ' 点検日付
        SaveSetting(RegKey, "Settings", "Date", SetData.CalibrateDate)
        ' 点検者
        SaveSetting(RegKey, "Settings", "Person", SetData.Person)

    End Sub

End Module
