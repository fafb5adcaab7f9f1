''' <summary>
''' Stand-in for FTDI's D2XX driver (FTD2XX.DLL, a Windows DLL) with one dust sensor attached,
''' for running the program where neither can be had. Only the calls that UsbModule and ClsUsb
''' make are here, with the driver's result values. The sensor's readings are taken in turn
''' from the environment variable FTD2XX_DUST (whole µg/m³, comma-separated, starting over at
''' the end); while it is unset no device is attached. While FTD2XX_EEPROM_ERROR is set, the
''' sensor answers each coefficient write with an EEPROM error. Each frame received and each
''' reply is printed to standard output.
''' </summary>
Module FTD2XX
    Public Enum FT_RESULT_t
        FT_OK = 0
        FT_INVALID_HANDLE = 1
        FT_DEVICE_NOT_FOUND = 2
        FT_INVALID_PARAMETER = 6
    End Enum

    Public Const FT_LIST_NUMBER_ONLY As Integer = &H80000000
    Public Const FT_LIST_BY_INDEX As Integer = &H40000000
    Public Const FT_OPEN_BY_SERIAL_NUMBER As Integer = 1
    Public Const FT_OPEN_BY_DESCRIPTION As Integer = 2
    Public Const FT_PURGE_RX As Integer = 1
    Public Const FT_PURGE_TX As Integer = 2

    Const DEVICE_DESCRIPTION As String = "COMM-01"
    Const DEVICE_SERIAL As String = "FT5D0001"
    Const DEVICE_HANDLE As Integer = 1

    Private IsOpen As Boolean
    Private ReadTimeout As Integer
    Private Received As String = ""     ' from the PC, short of a whole frame
    Private Replies As String = ""      ' from the sensor, not read yet
    Private ReadingIndex As Integer

    Private Function Attached() As Boolean
        Return Environ("FTD2XX_DUST") <> ""
    End Function

    Private Function Checked(ByVal handle As Integer) As FT_RESULT_t
        If IsOpen AndAlso handle = DEVICE_HANDLE Then Return FT_RESULT_t.FT_OK
        Return FT_RESULT_t.FT_INVALID_HANDLE
    End Function

    Public Function FT_GetNumberOfDevices(ByRef numDevices As Integer, ByVal buffer As String, ByVal flags As Integer) As FT_RESULT_t
        If flags <> FT_LIST_NUMBER_ONLY Then Return FT_RESULT_t.FT_INVALID_PARAMETER
        numDevices = If(Attached(), 1, 0)
        Return FT_RESULT_t.FT_OK
    End Function

    Public Function FT_GetDeviceString(ByVal index As Integer, ByRef buffer As String, ByVal flags As Integer) As FT_RESULT_t
        If Not Attached() OrElse index <> 0 Then Return FT_RESULT_t.FT_DEVICE_NOT_FOUND
        Select Case flags
            Case FT_LIST_BY_INDEX Or FT_OPEN_BY_SERIAL_NUMBER
                Mid(buffer, 1) = DEVICE_SERIAL & Chr(0)
            Case FT_LIST_BY_INDEX Or FT_OPEN_BY_DESCRIPTION
                Mid(buffer, 1) = DEVICE_DESCRIPTION & Chr(0)
            Case Else
                Return FT_RESULT_t.FT_INVALID_PARAMETER
        End Select
        Return FT_RESULT_t.FT_OK
    End Function

    Public Function FT_Open(ByVal index As Integer, ByRef handle As Integer) As FT_RESULT_t
        If Not Attached() OrElse index <> 0 Then Return FT_RESULT_t.FT_DEVICE_NOT_FOUND
        IsOpen = True
        handle = DEVICE_HANDLE
        Return FT_RESULT_t.FT_OK
    End Function

    Public Function FT_OpenEx(ByVal name As String, ByVal flags As Integer, ByRef handle As Integer) As FT_RESULT_t
        Select Case flags
            Case FT_OPEN_BY_SERIAL_NUMBER
                If name <> DEVICE_SERIAL Then Return FT_RESULT_t.FT_DEVICE_NOT_FOUND
            Case FT_OPEN_BY_DESCRIPTION
                If name <> DEVICE_DESCRIPTION Then Return FT_RESULT_t.FT_DEVICE_NOT_FOUND
            Case Else
                Return FT_RESULT_t.FT_INVALID_PARAMETER
        End Select
        Return FT_Open(0, handle)
    End Function

    Public Function FT_Close(ByVal handle As Integer) As FT_RESULT_t
        FT_Close = Checked(handle)
        IsOpen = False
    End Function

    Public Function FT_Purge(ByVal handle As Integer, ByVal mask As Integer) As FT_RESULT_t
        If (mask And FT_PURGE_RX) <> 0 Then Replies = ""
        If (mask And FT_PURGE_TX) <> 0 Then Received = ""
        Return Checked(handle)
    End Function

    Public Function FT_SetTimeouts(ByVal handle As Integer, ByVal readTimeoutMs As Integer, ByVal writeTimeoutMs As Integer) As FT_RESULT_t
        ReadTimeout = readTimeoutMs
        Return Checked(handle)
    End Function

    Public Function FT_SetBaudRate(ByVal handle As Integer, ByVal baudRate As Integer) As FT_RESULT_t
        Return Checked(handle)
    End Function

    Public Function FT_SetDataCharacteristics(ByVal handle As Integer, ByVal wordLength As Integer, ByVal stopBits As Integer, ByVal parity As Integer) As FT_RESULT_t
        Return Checked(handle)
    End Function

    ' The sensor answers each whole frame (STX ... ETX) as soon as it has come in.
    Public Function FT_Write(ByVal handle As Integer, ByVal buffer As String, ByVal length As Integer, ByRef bytesWritten As Integer) As FT_RESULT_t
        Dim frameEnd As Integer

        If Checked(handle) <> FT_RESULT_t.FT_OK Then Return FT_RESULT_t.FT_INVALID_HANDLE
        Received &= Left(buffer, length)
        bytesWritten = length
        frameEnd = InStr(Received, Chr(3))
        Do While frameEnd > 0
            Replies &= Answer(Left(Received, frameEnd))
            Received = Mid(Received, frameEnd + 1)
            frameEnd = InStr(Received, Chr(3))
        Loop
        Return FT_RESULT_t.FT_OK
    End Function

    ' With nothing to read, the driver waits the read timeout and returns no bytes.
    Public Function FT_Read(ByVal handle As Integer, ByRef buffer As String, ByVal bytesToRead As Integer, ByRef bytesReturned As Integer) As FT_RESULT_t
        If Checked(handle) <> FT_RESULT_t.FT_OK Then Return FT_RESULT_t.FT_INVALID_HANDLE
        If Replies = "" Then Threading.Thread.Sleep(ReadTimeout)
        bytesReturned = Math.Min(bytesToRead, Len(Replies))
        Mid(buffer, 1) = Left(Replies, bytesReturned)
        Replies = Mid(Replies, bytesReturned + 1)
        Return FT_RESULT_t.FT_OK
    End Function

    ' Frame: STX, the text, two BCC characters that bring the text's bytes to 0 mod 256, ETX.
    ' The reply's digit after STX: 0 done, 1 a frame the sensor cannot take, 2 an EEPROM error.
    Private Function Answer(ByVal frame As String) As String
        Dim text As String
        Dim reply As String = "1"
        Dim readings() As String

        Console.WriteLine("FTD2XX < " & Printable(frame))
        frame = Mid(frame, InStr(frame, Chr(2)) + 1)
        text = Left(frame, Math.Max(Len(frame) - 3, 0))
        If Len(frame) >= 3 AndAlso Bcc(text) = Mid(frame, Len(frame) - 2, 2) Then
            Select Case Split(text, ",")(0)
                Case "RMD"
                    readings = Split(Environ("FTD2XX_DUST"), ",")
                    reply = "0," & CInt(readings(ReadingIndex Mod readings.Length)).ToString("0000")
                    ReadingIndex += 1
                Case "WDC"
                    reply = If(Environ("FTD2XX_EEPROM_ERROR") <> "", "2", "0")
            End Select
        End If
        reply = Chr(2) & reply & Bcc(reply) & Chr(3)
        Console.WriteLine("FTD2XX > " & Printable(reply))
        Return reply
    End Function

    Private Function Bcc(ByVal text As String) As String
        Dim sum As Integer
        For Each c As Char In text
            sum += Asc(c)
        Next
        Return Right("0" & Hex((256 - sum Mod 256) Mod 256), 2)
    End Function

    Private Function Printable(ByVal frame As String) As String
        Return frame.Replace(Chr(2), "<STX>").Replace(Chr(3), "<ETX>")
    End Function
End Module
