''' <summary>
''' Declares the records and module-level state that the whole program shares. SetData holds the
''' calibration settings, MeasureData the measured rows and LogFileInfo the log file header. Main
''' sizes SetData.StdDust_mg before anything reads the settings. Get_LogData fills LogFileInfo and
''' MeasureData when a saved log is read back.
''' </summary>
Module modUserType
    ' 測定データ
    Public Structure MeasureData_t
        Dim MeasureDateTime As Date
        Dim Dust As Integer         ' [μg/㎥]
        Dim Temp As Single
        Dim Humi As Single
    End Structure

    ' ログファイルの記録情報
    Public Structure LogFileData_t
        Dim StartDateTime As Date
        Dim EndDateTime As Date
        Dim LogInterval As Integer
        Dim LogDataCount As Integer
    End Structure

    ' ログファイル情報
    Public Structure LogFileInfo_t
        Dim FileName As String
        Dim ConstructionName As String
        Dim MeasureLocation As String
        Dim MeasureCompany As String
        Dim Person As String
        Dim Comment() As String
        Dim LogFileData As LogFileData_t
    End Structure

    ' 粉塵補正係数（1区間分）
    Public Structure DustCoefs_t
        ''' <summary>
        ''' Send_WDC writes a and b with four decimals, so 2 goes out as 2.0000 and -40 as -40.0000.
        ''' </summary>
        Dim a As Single             ' 傾き
        Dim b As Single             ' 切片
        ''' <summary>
        ''' The last active segment ends at 1000, as the straight line's single segment does.
        ''' </summary>
        Dim Dust As Integer         ' 区間の上限 [μg/㎥]
    End Structure

    ' 校正設定
    Public Structure SetData_t
        Dim CalibrateDate As String
        Dim Person As String
        ''' <summary>
        ''' Main sizes it with ReDim (6), giving elements 0 to 6, so points 1 to 6 index it
        ''' directly.
        ''' </summary>
        Dim StdDust_mg() As Single  ' 基準粉塵 [mg/㎥]（1～6）
        Dim DustType As Integer     ' 折れ線タイプ
        Dim Dust_SampleTime As Integer  ' 1ポイントあたりの測定時間 [秒]
    End Structure

    Public Structure PsInfo_t
        Dim LogInterval As Integer
        Dim K_Value As Single
    End Structure

    ' オペレータ情報
    Public Structure OperatorInfo_t
        Dim OperatorRegCount As Short
        Dim OperatorNames As Collection
        Dim LastOperator As String
    End Structure

    ' サンプリング状態
    Public Enum EnumSampleStatus
        mcSAMPLE_NONE
        mcSAMPLE_BUSY
        mcSAMPLE_STOP
        mcSAMPLE_FINISH
        mcSAMPLE_ERROR_STOP
    End Enum

    ' 画面メッセージ
    Public Enum EnumMSGID
        MSGID_BLANK
        MSGID_NO_SAMPLE
        MSGID_NO_FINISH_POINT
        MSGID_EXEC_SAMPLE
        MSGID_FINISH_SAMPLE
        MSGID_STOP_SAMPLE
        MSGID_FINISH_CAL_COEFS
        MSGID_FINISH_DUST_COEFS
        MSGID_ERROR_COMM
        MSGID_ERROR_DUST_COEFS
    End Enum

    Public SetData As SetData_t
    Public PsInfo As PsInfo_t
    Public OperatorInfo As OperatorInfo_t
    Public DataSaveFolder As String
    Public SystemPassword As String
    Public LogFileInfo As LogFileInfo_t
    Public MeasureData() As MeasureData_t
    Public RetryCount As Integer
End Module
