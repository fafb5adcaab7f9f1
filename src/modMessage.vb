''' <summary>
''' Shows the calibration program's message boxes, all under one title and each modal, so the caller
''' waits until the user dismisses it. Notices and errors are Subs that only show text with an
''' information or exclamation icon. The three questions are Functions that hand back the user's Yes
''' or No as a MsgBoxResult, and their callers decide what follows. DispMessage_Finish_DustCoefsSet
''' picks its success or failure text from a flag.
''' </summary>
Module modMessage
    ''' <summary>
    ''' Every box here carries this title, so all of them read as coming from the dust calibration
    ''' window.
    ''' </summary>
    Const MSG_TITLE As String = "粉塵校正"

    ' レジストリ作成・再構築
    Public Sub DispMessage_Registry_NewMake()
        MsgBox("初回起動のため、設定を作成します。", MsgBoxStyle.Information, MSG_TITLE)
    End Sub

    Public Sub DispMessage_Registry_NewMake_Finish()
        MsgBox("設定の作成が完了しました。", MsgBoxStyle.Information, MSG_TITLE)
    End Sub

    Public Sub DispMessage_Registry_Update()
        MsgBox("バージョンが異なるため、設定を再構築します。", MsgBoxStyle.Information, MSG_TITLE)
    End Sub

    Public Sub DispMessage_Registry_Update_Finish()
        MsgBox("設定の再構築が完了しました。", MsgBoxStyle.Information, MSG_TITLE)
    End Sub

    ' 問い合わせ（はい／いいえ）
    Public Function DispMessage_Query_ReSampling() As MsgBoxResult
        Return MsgBox("このポイントはサンプリング済みです。" & vbCrLf & "再サンプリングしますか？", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, MSG_TITLE)
    End Function

    Public Function DispMessage_Query_NewSampling() As MsgBoxResult
        Return MsgBox("測定値をクリアして、新規にサンプリングしますか？", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, MSG_TITLE)
    End Function

    Public Function DispMessage_Query_CalcDust_Cancel() As MsgBoxResult
        Return MsgBox("粉塵校正を中止しますか？", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, MSG_TITLE)
    End Function

    ' エラー
    Public Sub DispMessage_Error_NoSamplePoint()
        MsgBox("サンプリングしていないポイントがあります。", MsgBoxStyle.Exclamation, MSG_TITLE)
    End Sub

    Public Sub DispMessage_Error_MultiPoint_StdDust_Setting()
        MsgBox("基準粉塵はポイント1から順に大きな値を設定して下さい。", MsgBoxStyle.Exclamation, MSG_TITLE)
    End Sub

    Public Sub DispMessage_Error_UsbDeviceNone()
        MsgBox("USBデバイスが見つかりません。" & vbCrLf & "センサーの接続を確認して下さい。", MsgBoxStyle.Exclamation, MSG_TITLE)
    End Sub

    Public Sub DispMessage_Error_FileSave()
        MsgBox("ファイルの保存に失敗しました。", MsgBoxStyle.Exclamation, MSG_TITLE)
    End Sub

    ' 完了・中止
    Public Sub DispMessage_Finish_FileSave()
        MsgBox("ファイルを保存しました。", MsgBoxStyle.Information, MSG_TITLE)
    End Sub

    Public Sub DispMessage_Cancel_FileSave()
        MsgBox("ファイルの保存を中止しました。", MsgBoxStyle.Information, MSG_TITLE)
    End Sub

    Public Sub DispMessage_Stop_Sample()
        MsgBox("サンプリングを中止しました。", MsgBoxStyle.Information, MSG_TITLE)
    End Sub

    ' rtn: 1 = センサーへ書込み成功, 0 = 失敗
    Public Sub DispMessage_Finish_DustCoefsSet(ByVal rtn As Integer)
        ' Only exactly 1 counts as success; 0 or any other value shows the failure text with an
        ' exclamation icon.
        If rtn = 1 Then
            MsgBox("粉塵補正係数をセンサーに設定しました。", MsgBoxStyle.Information, MSG_TITLE)
        Else
            MsgBox("粉塵補正係数の設定に失敗しました。", MsgBoxStyle.Exclamation, MSG_TITLE)
        End If
    End Sub
End Module
