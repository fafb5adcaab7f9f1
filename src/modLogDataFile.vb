''' <summary>
''' Reads and writes measurement logs as Shift-JIS text with comma-separated fields. Save_LogData
''' writes a PS_DSP marker line, labelled header rows, a data-count row and then one dust,
''' temperature, humidity row per sample. Get_LogData reads that layout back into the shared
''' LogFileInfo and MeasureData, rebuilding each sample's time from the start time and the interval.
''' Save_CSVData writes a separate export with date and time columns and no marker line, which
''' Get_LogData rejects. The row labels that are written must match the Case labels that are read.
''' </summary>
Module modLogDataFile
    ' データファイル書き込み
    Sub Save_LogData(ByVal FileName As String, ByRef LogFileInfo As modUserType.LogFileInfo_t, ByRef LogData() As modUserType.MeasureData_t)
        Dim sw As System.IO.StreamWriter
        Dim SaveFileName As String

        Dim idx As Integer

        ' Only the bare file name goes into the header row; the full path is used just to open the
        ' file, which is overwritten rather than appended to.
        SaveFileName = System.IO.Path.GetFileName(FileName)     ' ファイル名のみ抽出


        ' ログファイル書き込みオープン
        sw = My.Computer.FileSystem.OpenTextFileWriter(FileName, False, System.Text.Encoding.GetEncoding("Shift-JIS"))

        ' ヘッダー
        sw.WriteLine("PS_DSP")

        ' 保存ファイル名
        sw.WriteLine("保存ファイル名," & SaveFileName)
        ' 測定場所
        sw.WriteLine("測定場所," & LogFileInfo.MeasureLocation)

        ' 記録者
        sw.WriteLine("記録者," & LogFileInfo.Person)

        ' 備考
        sw.Write("備考")
        ' Each comment element gets its own leading comma, so n elements make n+1 fields on the 備考
        ' row; Get_LogData rebuilds the array from that field count.
        For idx = 1 To LogFileInfo.Comment.Length
            sw.Write("," & LogFileInfo.Comment(idx - 1))
        Next
        sw.Write(vbCrLf)

        ' 開始日時
        sw.WriteLine("記録開始日時," & LogFileInfo.LogFileData.StartDateTime.ToString("yyyy年MM月dd日 HH時mm分ss秒"))
        ' 終了日時
        sw.WriteLine("記録終了日時," & LogFileInfo.LogFileData.EndDateTime.ToString("yyyy年MM月dd日 HH時mm分ss秒"))
        ' 記録間隔
        sw.WriteLine("記録間隔," & LogFileInfo.LogFileData.LogInterval.ToString)


        '----------------------------------------------------
        ' データカウント
        sw.WriteLine("データ数," & LogFileInfo.LogFileData.LogDataCount)


        ' Writes LogDataCount rows, so LogData must hold at least that many entries. Each row has
        ' exactly three fields, which is how Get_LogData tells data rows from labelled rows.
        For idx = 1 To LogFileInfo.LogFileData.LogDataCount
            sw.WriteLine("{0},{1},{2}", LogData(idx - 1).Dust.ToString("0"), LogData(idx - 1).Temp.ToString("0.0"), LogData(idx - 1).Humi.ToString("0.0"))
        Next
        sw.Flush()
        sw.Close()

    End Sub

    ' データファイル読み込み
    Function Get_LogData(ByVal FileName As String) As Integer
        Dim i As Integer
        Dim StrBuffer() As String
        Dim StrLine() As String
        Const Head As String = "PS_DSP"
        Dim j As Integer
        Dim DataIndex As Integer        ' データの格納位置（データ数の行を読むまで -1）
        Dim dt As DateTime

        Dim dc As New System.Globalization.CultureInfo("ja-JP")
        Dim LogInterval As Integer

        Try

            ' DataIndex stays -1 until the count row sizes MeasureData, so a data row before that
            ' row indexes -1, throws, and is caught, giving -1.
            DataIndex = -1
            ' データを読み込む
            LogInterval = 0
            StrBuffer = System.IO.File.ReadAllLines(FileName, System.Text.Encoding.GetEncoding("Shift-JIS"))

            ' Double quotes are stripped from every line, so fields wrapped in quotes parse the
            ' same as bare ones.
            StrBuffer(0) = StrBuffer(0).Replace("""", "")

            ' The first line, without its quotes, must be exactly PS_DSP. Files from Save_CSVData
            ' lack this line, so they are rejected here.
            If StrBuffer(0) = Head Then

                For i = 1 To UBound(StrBuffer)
                    StrBuffer(i) = StrBuffer(i).Replace("""", "")
                    StrLine = StrBuffer(i).Split(",")
                    '-------------------------------------
                    Select Case StrLine(0)
                        Case "保存ファイル名"
                        Case "測定場所"
                            LogFileInfo.MeasureLocation = StrLine(1)
                        Case "記録者"
                            LogFileInfo.Person = StrLine(1)
                        Case "備考"
                            ' Keeps every field after the label: "備考,a,b" splits into three
                            ' fields, so Comment becomes (0 To 1) holding a and b, while a bare 備考
                            ' row gives an empty array.
                            ReDim LogFileInfo.Comment(StrLine.Length - 2)
                            For j = 1 To StrLine.Length - 1
                                LogFileInfo.Comment(j - 1) = StrLine(j)
                            Next
                        Case "記録開始日時"
                            ' 開始日時

                            LogFileInfo.LogFileData.StartDateTime = DateTime.Parse(StrLine(1), dc, Globalization.DateTimeStyles.AssumeLocal)
                            ' dt starts at the recorded start time and stamps the data rows, so
                            ' the start-time and interval rows must come before the data, as
                            ' Save_LogData writes them.
                            dt = LogFileInfo.LogFileData.StartDateTime


                        Case "記録終了日時"
                            ' 終了日時
                            LogFileInfo.LogFileData.EndDateTime = DateTime.Parse(StrLine(1), dc, Globalization.DateTimeStyles.AssumeLocal)
                        Case "記録間隔"
                            ' 記録間隔
                            LogFileInfo.LogFileData.LogInterval = CInt(StrLine(1))
                            LogInterval = CInt(StrLine(1))
                        Case "データ数"
                            LogFileInfo.LogFileData.LogDataCount = CLng(StrLine(1))
                            DataIndex = 0
                            ' Sizes MeasureData from the stated count; if there are more data rows
                            ' than that, they run past the end and finish in the Catch.
                            ReDim MeasureData(0 To (LogFileInfo.LogFileData.LogDataCount - 1))

                        Case Else
                            If StrLine.Length = 3 Then


                                MeasureData(DataIndex).MeasureDateTime = dt
                                ' A dust value with a decimal point is read as a fraction and
                                ' scaled by 1000, e.g. "0.125" becomes 125; whole numbers are
                                ' stored as written.
                                If InStr(StrLine(0), ".") > 0 Then
                                    Dim Dust As Single
                                    Dust = CSng(StrLine(0))
                                    MeasureData(DataIndex).Dust = CInt(Dust * 1000)
                                Else
                                    MeasureData(DataIndex).Dust = CInt(StrLine(0))
                                End If

                                MeasureData(DataIndex).Temp = CSng(StrLine(1))
                                MeasureData(DataIndex).Humi = CSng(StrLine(2))

                                DataIndex += 1

                                ' Each sample is one interval after the one before: start 10:00:00
                                ' with interval 5 gives 10:00:00, 10:00:05, 10:00:10. With no
                                ' interval row, LogInterval stays 0 and every sample gets the
                                ' start time.
                                dt = dt.AddSeconds(LogInterval)

                            End If
                    End Select
                Next

            Else
                ' A missing marker blanks the header fields and leaves a two-element Comment whose
                ' first entry is empty; MeasureData is left as it was.
                LogFileInfo.ConstructionName = ""
                LogFileInfo.MeasureLocation = ""
                LogFileInfo.MeasureCompany = ""
                LogFileInfo.Person = ""
                ReDim LogFileInfo.Comment(1)
                LogFileInfo.Comment(0) = ""


                Get_LogData = -1
            End If

        Catch ex As Exception
            ' A successful read never assigns the result, so it returns the Integer default 0; -1
            ' means a wrong first line or an exception while reading.
            Get_LogData = -1
        End Try

    End Function

    ''' <summary>
    ''' Writes the same header rows but without the PS_DSP line, puts LogFileInfo.FileName in the
    ''' first row, and adds a blank line before the data.
    ''' </summary>
    Sub Save_CSVData(ByVal FileName As String, ByRef LogFileInfo As modUserType.LogFileInfo_t, ByRef LogData() As modUserType.MeasureData_t)
        Dim sw As System.IO.StreamWriter
        Dim idx As Integer

        ' ログファイル書き込みオープン
        sw = My.Computer.FileSystem.OpenTextFileWriter(FileName, False, System.Text.Encoding.GetEncoding("Shift-JIS"))

        ' 保存ファイル名
        sw.WriteLine("ファイル名," & LogFileInfo.FileName)
        ' 測定場所
        sw.WriteLine("測定場所," & LogFileInfo.MeasureLocation)

        ' 記録者
        sw.WriteLine("記録者," & LogFileInfo.Person)

        ' 備考
        sw.Write("備考")
        For idx = 1 To LogFileInfo.Comment.Length
            sw.Write("," & LogFileInfo.Comment(idx - 1))
        Next
        sw.Write(vbCrLf)

        ' 開始日時
        sw.WriteLine("記録開始日時," & LogFileInfo.LogFileData.StartDateTime.ToString("yyyy年MM月dd日 HH時mm分ss秒"))
        ' 終了日時
        sw.WriteLine("記録終了日時," & LogFileInfo.LogFileData.EndDateTime.ToString("yyyy年MM月dd日 HH時mm分ss秒"))
        ' 記録間隔
        sw.WriteLine("記録間隔," & LogFileInfo.LogFileData.LogInterval.ToString)

        sw.WriteLine()


        '----------------------------------------------------

        For idx = 1 To LogFileInfo.LogFileData.LogDataCount
            With LogData(idx - 1)
                ' Each row holds a 1-based sample number, the date, the time, dust, temperature
                ' and humidity: six fields in all.
                sw.WriteLine(String.Format("{0},{1},{2},{3},{4},{5}", idx.ToString, .MeasureDateTime.ToString("yyyy/MM/dd"), .MeasureDateTime.ToString("HH:mm:ss"), .Dust.ToString("0"), .Temp.ToString("0.0"), .Humi.ToString("0.0")))
            End With
        Next
        sw.Flush()
        sw.Close()

    End Sub

End Module
