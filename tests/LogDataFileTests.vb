''' <summary>
''' Writes a three-row log to a temporary file and reads it back with Get_LogData, which answers 0
''' for a log and -1 for the CSV export. Dispose deletes the file after each test.
''' </summary>
Public Class LogDataFileTests
    Implements IDisposable

    Private ReadOnly FileName As String = IO.Path.GetTempFileName()
    Private ReadOnly Info As New LogFileInfo_t With {.FileName = "log.csv", .MeasureLocation = "工場A", .Person = "山田", .Comment = {"a", "b"}}
    Private ReadOnly Rows(2) As MeasureData_t

    Public Sub New()
        Info.LogFileData = New LogFileData_t With {.StartDateTime = #12/1/2026 10:00:00 AM#, .EndDateTime = #12/1/2026 10:00:10 AM#, .LogInterval = 5, .LogDataCount = 3}
        For i = 0 To 2
            ' Rows are five seconds apart from the start time, matching LogInterval, with dust
            ' values of 100, 101 and 102 µg/m³.
            Rows(i) = New MeasureData_t With {.MeasureDateTime = Info.LogFileData.StartDateTime.AddSeconds(5 * i), .Dust = 100 + i, .Temp = 20.5, .Humi = 50.5}
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(FileName)
    End Sub

    <Fact>
    Public Sub ASavedLogIsReadBackWithItsRowTimesRebuilt()
        Save_LogData(FileName, Info, Rows)
        LogFileInfo = New LogFileInfo_t

        Assert.Equal(0, Get_LogData(FileName))

        Assert.Equal("工場A", LogFileInfo.MeasureLocation)
        Assert.Equal("山田", LogFileInfo.Person)
        Assert.Equal({"a", "b"}, LogFileInfo.Comment)
        Assert.Equal(Info.LogFileData, LogFileInfo.LogFileData)
        Assert.Equal(Rows, MeasureData)
    End Sub

    <Fact>
    Public Sub ADustValueWithADecimalPointIsReadInMicrograms()
        Dim sjis As Text.Encoding = Text.Encoding.GetEncoding("Shift-JIS")
        Save_LogData(FileName, Info, Rows)
        ' The file is read and written back as Shift-JIS, with the second row's dust changed from
        ' 101 to 0.125.
        IO.File.WriteAllText(FileName, IO.File.ReadAllText(FileName, sjis).Replace("101,", "0.125,"), sjis)

        Assert.Equal(0, Get_LogData(FileName))

        ' A value with a decimal point is taken as mg/m³, so 0.125 is stored as 125 µg/m³.
        Assert.Equal(125, MeasureData(1).Dust)
    End Sub

    <Fact>
    Public Sub TheCsvExportHasIndexedDatedRowsAndIsNoLog()
        Save_CSVData(FileName, Info, Rows)

        ' After seven header lines come a blank line and one row per reading, holding its 1-based
        ' index, date, time, dust, temperature and humidity.
        Assert.Equal({"", "1,2026/12/01,10:00:00,100,20.5,50.5", "2,2026/12/01,10:00:05,101,20.5,50.5", "3,2026/12/01,10:00:10,102,20.5,50.5"},
                     IO.File.ReadAllLines(FileName).Skip(7))
        Assert.Equal(-1, Get_LogData(FileName))
    End Sub
End Class
