''' <summary>
''' The sensor's commands over the shared Usb device. A frame is STX, the command, the two
''' check characters of CalcBcc and ETX. The sensor answers in the same form, with its response
''' digit right after STX.
''' </summary>
Module modCommand
    Public Enum EnumCOMM_RESPONSE
        COMM_RES_OK = 0             ' 正常
        COMM_RES_ERROR_EEPROM = 2   ' EEPROM書込みエラー
        COMM_RES_TIMEOUT = -1       ' 応答なし（センサーの応答ではない）
    End Enum

    Const STX As String = Chr(2)
    Const ETX As String = Chr(3)

    ' 粉塵データ要求
    Public Function Send_RMD() As EnumCOMM_RESPONSE
        Return Send_Command("RMD")
    End Function

    ' 粉塵補正係数書込み：折れ線タイプと5区間の a, b, D
    Public Function Send_WDC(ByVal type As Integer, ByVal coefs() As DustCoefs_t) As EnumCOMM_RESPONSE
        Dim cmd As String
        Dim i As Integer

        cmd = "WDC," & type.ToString
        For i = 1 To 5
            cmd &= "," & coefs(i).a.ToString("0.0000") & "," & coefs(i).b.ToString("0.0000") & "," & coefs(i).Dust.ToString
        Next
        Return Send_Command(cmd)
    End Function

    ' The form sends again on a timeout, so a frame that could not be written counts as one.
    Private Function Send_Command(ByVal cmd As String) As EnumCOMM_RESPONSE
        Dim frame As String

        frame = STX & cmd & ETX
        frame = STX & cmd & CalcBcc(frame) & ETX
        If Usb.Write(frame) <> FTD2XX.FT_RESULT_t.FT_OK Then
            Return EnumCOMM_RESPONSE.COMM_RES_TIMEOUT
        End If
        Return EnumCOMM_RESPONSE.COMM_RES_OK
    End Function

    ' 応答受信：TimeOut [ms] 以内に ETX までの1フレーム
    Public Function GetReceiveData(ByRef value As String, ByVal TimeOut As Integer) As EnumCOMM_RESPONSE
        Dim received As String = ""
        Dim data As String = ""
        Dim watch As Stopwatch = Stopwatch.StartNew()

        Do
            If Usb.Read(data) <> FTD2XX.FT_RESULT_t.FT_OK Then Exit Do
            received &= data
            If InStr(received, ETX) > 0 Then
                value = Left(received, InStr(received, ETX))
                Return EnumCOMM_RESPONSE.COMM_RES_OK
            End If
        Loop While watch.ElapsedMilliseconds < TimeOut
        Return EnumCOMM_RESPONSE.COMM_RES_TIMEOUT
    End Function
End Module
