''' <summary>
''' The open FTDI USB device, over the D2XX driver. Each call answers the driver's result, and
''' 0 (FT_OK) is success.
''' </summary>
Class ClsUsb
    Private Handle As Integer

    Public Function DeviceOpenByIndex(ByVal Index As Integer) As FTD2XX.FT_RESULT_t
        Return FTD2XX.FT_Open(Index, Handle)
    End Function

    Public Function DeviceOpenBySerialNumber(ByVal SerialNumber As String) As FTD2XX.FT_RESULT_t
        Return FTD2XX.FT_OpenEx(SerialNumber, FTD2XX.FT_OPEN_BY_SERIAL_NUMBER, Handle)
    End Function

    Public Function DeviceOpenByDescription(ByVal Description As String) As FTD2XX.FT_RESULT_t
        Return FTD2XX.FT_OpenEx(Description, FTD2XX.FT_OPEN_BY_DESCRIPTION, Handle)
    End Function

    ' 送受信バッファのクリア
    Public Function Purge() As FTD2XX.FT_RESULT_t
        Return FTD2XX.FT_Purge(Handle, FTD2XX.FT_PURGE_RX Or FTD2XX.FT_PURGE_TX)
    End Function

    Public Function SetTimeout(ByVal ReadTimeout As Integer, ByVal WriteTimeout As Integer) As FTD2XX.FT_RESULT_t
        Return FTD2XX.FT_SetTimeouts(Handle, ReadTimeout, WriteTimeout)
    End Function

    ' The enums of UsbModule carry the driver's own values.
    Public Function SetConfig(ByVal baud As enumUSB_CONFIG_BAUDRATE, ByVal parity As enumUSB_CONFIG_PARITY, ByVal databits As enumUSB_CONFIG_DATA_BITS, ByVal stopbits As enumUSB_CONFIG_STOP_BITS) As FTD2XX.FT_RESULT_t
        SetConfig = FTD2XX.FT_SetBaudRate(Handle, baud)
        If SetConfig = FTD2XX.FT_RESULT_t.FT_OK Then
            SetConfig = FTD2XX.FT_SetDataCharacteristics(Handle, databits, stopbits, parity)
        End If
    End Function

    Public Function DeviceClose() As FTD2XX.FT_RESULT_t
        DeviceClose = FTD2XX.FT_Close(Handle)
        Handle = 0
    End Function

    Public Function Write(ByVal Data As String) As FTD2XX.FT_RESULT_t
        Dim written As Integer
        Return FTD2XX.FT_Write(Handle, Data, Len(Data), written)
    End Function

    ' What has come in, waiting at most the read timeout when nothing has.
    Public Function Read(ByRef Data As String) As FTD2XX.FT_RESULT_t
        Dim returned As Integer
        Data = Space(64)
        Read = FTD2XX.FT_Read(Handle, Data, Len(Data), returned)
        Data = Left(Data, returned)
    End Function
End Class
