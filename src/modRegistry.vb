''' <summary>
''' Loads the program's settings from the PS_DSP registry area into shared variables at startup.
''' Load_Registry first checks the stored version: on first run or on any other version it calls
''' Init_Registry, and after that it runs each Reg_Load_* routine. Each Reg_Init_* pairs a load with
''' a save. The load supplies defaults only for keys that are absent, and the save writes every
''' value back, so existing settings survive a rebuild and every key exists afterwards.
''' </summary>
Module modRegistry
    '
    Public Sub Load_Registry()
        Dim RegVer As String
        RegVer = GetSetting("PS_DSP", "SYSTEM", "Version", "")
        '
        If RegVer <> "0.01" Then        ' 版数違い？
            Select Case RegVer
                Case "" ' 初回起動
                    '---------------------------------------------------------
                    Call DispMessage_Registry_NewMake()
                    Call Init_Registry()
                    DispMessage_Registry_NewMake_Finish()
                    '---------------------------------------------------------

                Case Else   ' 版数違いなので，再構築
                    '---------------------------------------------------------
                    DispMessage_Registry_Update()
                    Call Init_Registry()
                    DispMessage_Registry_Update_Finish()
                    '---------------------------------------------------------

            End Select

        End If
        '
        Call Reg_Load_SystemPassword()          ' システムパスワード読込み
        '
        Call Reg_Load_OperatorInfo()            ' オペレータ情報
        Call Reg_Load_DataSaveFolder()          ' データ保存フォルダ
        Call Reg_Load_Setup()

        Call Reg_Load_StdDust()
        Call Reg_Load_DustType()
        Call Reg_Load_DustSampleTime()

    End Sub

    '*******************************************************************************
    '* Function Name    : Init_Registry
    '* Description      : レジストリ初期化
    '* Input            : none
    '* Output           : none
    '* Return           : none
    '* Note             : none
    '*******************************************************************************
    Public Sub Init_Registry()
        ' The version is written first, so the next start skips reinitialisation even if a later
        ' step here fails.
        Call SaveSetting("PS_DSP", "SYSTEM", "Version", "0.01")
        Call Reg_Init_OperatorInfo()       ' オペレータ情報の初期化
        Call Reg_Init_SaveFolder()
        Call Reg_Init_Setup()
        Call Reg_Init_StdDust()
        Call Reg_Init_DustType()
        Call Reg_Init_DustSampleTime()
    End Sub


    '*******************************************************************************
    '* Function Name    : Reg_Load_SystemPassword
    '* Description      : システムパスワード
    '* Input            : none
    '* Output           : none
    '* Return           : none
    '* Note             : none
    '*******************************************************************************
    Public Sub Reg_Load_SystemPassword()
        '
        SystemPassword = GetSetting("PS_DSP", "SYSTEM", "Pwd", "")
        '
    End Sub


    ' オペレータ情報
    Public Sub Reg_Init_OperatorInfo()
        Call Reg_Load_OperatorInfo()
        Call Reg_Save_OperatorInfo()
    End Sub

    Public Sub Reg_Load_OperatorInfo()
        Dim OperatorCnt As Short
        Dim OperatorStr As String
        Dim OperatorName As String

        With OperatorInfo
            .OperatorRegCount = CShort(GetSetting("PS_DSP", "SYSTEM", "OperatorRegCount", "0"))

            .OperatorNames = New Collection
            '
            For OperatorCnt = 1 To .OperatorRegCount
                OperatorStr = "Operator" + OperatorCnt.ToString
                OperatorName = GetSetting("PS_DSP", "SYSTEM", OperatorStr, "")
                ' Loading stops at the first empty name, so the 1-based collection can hold fewer
                ' names than OperatorRegCount.
                If OperatorName = "" Then Exit For
                .OperatorNames.Add(OperatorName)
            Next
            '
            .LastOperator = GetSetting("PS_DSP", "SYSTEM", "LastOperator", "")

        End With
    End Sub
    '
    Public Sub Reg_Save_OperatorInfo()
        Dim OperatorCnt As Short
        Dim OperatorStr As String

        With OperatorInfo
            ' The count is reset to the collection size before saving, e.g. three names write
            ' Operator1 to Operator3 and a count of 3. Higher-numbered keys left from a longer
            ' list stay in the registry, but the loader reads only up to the count.
            .OperatorRegCount = CShort(.OperatorNames.Count)
            '
            For OperatorCnt = 1 To .OperatorNames.Count
                OperatorStr = "Operator" + OperatorCnt.ToString
                SaveSetting("PS_DSP", "SYSTEM", OperatorStr, CStr(.OperatorNames.Item(OperatorCnt)))
            Next
            '
            SaveSetting("PS_DSP", "SYSTEM", "OperatorRegCount", .OperatorRegCount.ToString)
            SaveSetting("PS_DSP", "SYSTEM", "LastOperator", .LastOperator.ToString)
        End With
    End Sub

    Sub Reg_Init_SaveFolder()
        Call Reg_Load_DataSaveFolder()
        Call Reg_Save_DataSaveFolder()
    End Sub

    Sub Reg_Load_DataSaveFolder()
        ' Falls back to a fixed folder when the key is absent.
        DataSaveFolder = GetSetting("PS_DSP", "SYSTEM", "DataSaveFolder", "C:\PS_DSP\Data")
    End Sub

    Sub Reg_Save_DataSaveFolder()
        SaveSetting("PS_DSP", "SYSTEM", "DataSaveFolder", DataSaveFolder)
    End Sub

    ' データログインターバル
    Sub Reg_Init_Setup()
        Call Reg_Load_Setup()
        Call Reg_Save_Setup()
    End Sub

    Sub Reg_Load_Setup()
        ' Defaults are a log interval of 1 and a K value of 1.00; the stored text is converted
        ' with CInt and CSng.
        PsInfo.LogInterval = CInt(GetSetting("PS_DSP", "SYSTEM", "LogInterval", "1"))
        PsInfo.K_Value = CSng(GetSetting("PS_DSP", "SYSTEM", "K_Value", "1.00"))
    End Sub

    Sub Reg_Save_Setup()
        ' The numeric values are converted to text implicitly when passed to SaveSetting.
        SaveSetting("PS_DSP", "SYSTEM", "LogInterval", PsInfo.LogInterval)
        SaveSetting("PS_DSP", "SYSTEM", "K_Value", PsInfo.K_Value)
    End Sub

    Sub Reg_Init_StdDust()
        Call Reg_Load_StdDust()
        Call Reg_Save_StdDust()
    End Sub

    Sub Reg_Load_StdDust()
        Dim i As Short
        Dim RegName As String

        ' Uses elements 1 to 6 only; element 0 of the array that Main sizes is not used. Each
        ' element's current value is its default, so right after ReDim a missing key yields 0.
        For i = 1 To 6
            RegName = "StdDust" + i.ToString
            SetData.StdDust_mg(i) = CSng(GetSetting("PS_DSP", "SYSTEM", RegName, SetData.StdDust_mg(i).ToString))
        Next i
    End Sub

    Sub Reg_Save_StdDust()
        Dim RegName As String
        Dim i As Short

        For i = 1 To 6
            RegName = "StdDust" + i.ToString
            SaveSetting("PS_DSP", "SYSTEM", RegName, SetData.StdDust_mg(i).ToString)
        Next i
    End Sub

    Sub Reg_Init_DustType()
        Call Reg_Load_DustType()
        Call Reg_Save_DustType()
    End Sub

    Sub Reg_Load_DustType()
        ' Dust type defaults to 0 here, and Reg_Load_DustSampleTime defaults the sample time to
        ' 10.
        SetData.DustType = CInt(GetSetting("PS_DSP", "SYSTEM", "DustType", "0"))
    End Sub

    Sub Reg_Save_DustType()
        SaveSetting("PS_DSP", "SYSTEM", "DustType", SetData.DustType.ToString)
    End Sub

    Sub Reg_Init_DustSampleTime()
        Call Reg_Load_DustSampleTime()
        Call Reg_Save_DustSampleTime()
    End Sub

    Sub Reg_Load_DustSampleTime()
        SetData.Dust_SampleTime = CInt(GetSetting("PS_DSP", "SYSTEM", "DustSampleTime", "10"))
    End Sub

    Sub Reg_Save_DustSampleTime()
        SaveSetting("PS_DSP", "SYSTEM", "DustSampleTime", SetData.Dust_SampleTime.ToString)
    End Sub

End Module
