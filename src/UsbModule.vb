''' <summary>
''' Wraps an FTDI D2XX device for the rest of the program: it lists attached devices, opens one by
''' index, serial number or description, applies line settings and closes it, and it also computes a
''' checksum for message strings. Device listing calls FTD2XX directly, while opening, configuring
''' and closing go through the one shared ClsUsb instance. Every wrapper stores its status in the
''' shared FT_Result field, so that field always holds the outcome of the latest call. Opening also
''' purges the device and sets its timeouts before returning.
''' </summary>
Module UsbModule
    ''' <summary>
    ''' Each member's value is the rate in bits per second, so a member can be passed on as a plain
    ''' number.
    ''' </summary>
    Public Enum enumUSB_CONFIG_BAUDRATE
        BAUD_300 = 300
        BAUD_600 = 600
        BAUD_1200 = 1200
        BAUD_2400 = 2400
        BAUD_4800 = 4800
        BAUD_9600 = 9600
        BAUD_14400 = 14400
        BAUD_19200 = 19200
        BAUD_38400 = 38400
        BAUD_57600 = 57600
        BAUD_115200 = 115200
        BAUD_230400 = 230400
        BAUD_460800 = 460800
        BAUD_921600 = 921600
    End Enum

    ''' <summary>
    ''' Flow values are separate single bits (&amp;H100, &amp;H200, &amp;H400), so they can be
    ''' combined with Or; FLOW_NONE is zero.
    ''' </summary>
    Public Enum enumUSB_CONFIG_FLOW
        FLOW_NONE = &H0
        FLOW_RTS_CTS = &H100
        FLOW_DTR_DSR = &H200
        FLOW_XON_XOFF = &H400
    End Enum

    Public Enum enumUSB_CONFIG_PARITY
        PARITY_NONE = 0
        PARITY_ODD = 1
        PARITY_EVEN = 2
        PARITY_MARK = 3
        PARITY_SPACE = 4
    End Enum

    Public Enum enumUSB_CONFIG_DATA_BITS
        DATA_7 = &H7
        DATA_8 = &H8
    End Enum

    Public Enum enumUSB_CONFIG_STOP_BITS
        STOP_1 = 0
        STOP_2 = 2
    End Enum

    Public Enum enumUSB_OPENTYPE
        USB_OPEN_INDEX = 0
        USB_OPEN_SERIALNO = 1
        USB_OPEN_DESCRIPTION = 2
    End Enum

    ''' <summary>
    ''' Status of the last D2XX call made by any wrapper here; each call overwrites it.
    ''' </summary>
    Dim FT_Result As FTD2XX.FT_RESULT_t
    Dim CBUS_Dir As Integer


    ''' <summary>
    ''' With sz nonzero, returns the first sz characters; with sz zero, cuts at the first nul, e.g.
    ''' "AB" &amp; Chr(0) &amp; "  " gives InStr 3 and so "AB".
    ''' </summary>
    Private Function GetString(ByRef strBuffer As String, ByRef sz As Integer) As String
        If sz <> 0 Then
            GetString = Left(strBuffer, sz)
        Else
            GetString = Left(strBuffer, (InStr(strBuffer, Chr(0)) - 1))
        End If
    End Function

    Public Function Usb_GetDeviceCount() As Integer
        Dim numDevices As Integer

        ' On failure the result is 0.
        FT_Result = FTD2XX.FT_GetNumberOfDevices(numDevices, Chr(0), FTD2XX.FT_LIST_NUMBER_ONLY)

        If FT_Result = FTD2XX.FT_RESULT_t.FT_OK Then
            Usb_GetDeviceCount = numDevices
        Else
            Usb_GetDeviceCount = 0
        End If

    End Function

    Public Function Usb_GetDeviceDescription(ByVal Index As Integer) As String
        Dim Stringbuffer As String

        Stringbuffer = Space(64)
        ' The description comes back nul-terminated in a 64-character buffer.
        FT_Result = FTD2XX.FT_GetDeviceString(Index, Stringbuffer, FTD2XX.FT_LIST_BY_INDEX Or FTD2XX.FT_OPEN_BY_DESCRIPTION)

        If FT_Result = FTD2XX.FT_RESULT_t.FT_OK Then
            Usb_GetDeviceDescription = GetString(Stringbuffer, 0)
        Else
            ' A failed call and an empty description both give an empty string.
            Usb_GetDeviceDescription = ""
        End If

    End Function

    Public Function Usb_GetDeviceSerialNo(ByVal Index As Integer) As String
        Dim Stringbuffer As String

        Stringbuffer = Space(16)
        ' The serial number comes back in a 16-character buffer.
        FT_Result = FTD2XX.FT_GetDeviceString(Index, Stringbuffer, FTD2XX.FT_LIST_BY_INDEX Or FTD2XX.FT_OPEN_BY_SERIAL_NUMBER)

        If FT_Result = FTD2XX.FT_RESULT_t.FT_OK Then
            Usb_GetDeviceSerialNo = GetString(Stringbuffer, 0)
        Else
            Usb_GetDeviceSerialNo = ""
        End If

    End Function

    ''' <summary>
    ''' The one shared handle object; both Usb_DeviceOpen overloads, Usb_SetConfig and
    ''' Usb_DeviceClose act on it.
    ''' </summary>
    Public Usb As New ClsUsb

    ''' <summary>
    ''' Index overload: only USB_OPEN_INDEX is accepted; the name-based modes return
    ''' FT_INVALID_PARAMETER without touching the device, because the String overload serves them.
    ''' </summary>
    Public Function Usb_DeviceOpen(ByVal mode As enumUSB_OPENTYPE, ByVal index As Integer) As Integer
        Select Case mode
            Case enumUSB_OPENTYPE.USB_OPEN_INDEX
                FT_Result = Usb.DeviceOpenByIndex(index)
            Case enumUSB_OPENTYPE.USB_OPEN_SERIALNO
                FT_Result = FTD2XX.FT_RESULT_t.FT_INVALID_PARAMETER
                Usb_DeviceOpen = FT_Result
                Exit Function
            Case enumUSB_OPENTYPE.USB_OPEN_DESCRIPTION
                FT_Result = FTD2XX.FT_RESULT_t.FT_INVALID_PARAMETER
                Usb_DeviceOpen = FT_Result
                Exit Function
        End Select
        ' Purge and the 100/100 timeouts run only while each earlier step returned FT_OK, so the
        ' result is either the first failing status or FT_OK.
        If FT_Result = FTD2XX.FT_RESULT_t.FT_OK Then
            FT_Result = Usb.Purge()
            If FT_Result = FTD2XX.FT_RESULT_t.FT_OK Then
                FT_Result = Usb.SetTimeout(100, 100)
            End If
        End If

        Usb_DeviceOpen = FT_Result
    End Function

    ''' <summary>
    ''' String overload: the mirror of the index overload, rejecting USB_OPEN_INDEX and opening by
    ''' serial number or description text.
    ''' </summary>
    Public Function Usb_DeviceOpen(ByVal mode As enumUSB_OPENTYPE, ByVal name As String) As Integer
        Select Case mode
            Case enumUSB_OPENTYPE.USB_OPEN_INDEX
                FT_Result = FTD2XX.FT_RESULT_t.FT_INVALID_PARAMETER
                Usb_DeviceOpen = FT_Result
                Exit Function
            Case enumUSB_OPENTYPE.USB_OPEN_SERIALNO
                FT_Result = Usb.DeviceOpenBySerialNumber(name)
            Case enumUSB_OPENTYPE.USB_OPEN_DESCRIPTION
                FT_Result = Usb.DeviceOpenByDescription(name)
        End Select
        If FT_Result = FTD2XX.FT_RESULT_t.FT_OK Then
            FT_Result = Usb.Purge()
            If FT_Result = FTD2XX.FT_RESULT_t.FT_OK Then
                FT_Result = Usb.SetTimeout(100, 100)
            End If
        End If

        Usb_DeviceOpen = FT_Result

    End Function

    Public Function Usb_SetConfig(ByVal baud As enumUSB_CONFIG_BAUDRATE, ByVal parity As enumUSB_CONFIG_PARITY, ByVal databits As enumUSB_CONFIG_DATA_BITS, ByVal stopbits As enumUSB_CONFIG_STOP_BITS) As Integer
        Usb_SetConfig = Usb.SetConfig(baud, parity, databits, stopbits)
    End Function

    Public Function Usb_DeviceClose() As Integer
        Usb_DeviceClose = Usb.DeviceClose()
    End Function

    ''' <summary>
    ''' Sums the character codes from the second to the next-to-last character, skipping the first
    ''' and last. It then negates the sum and keeps the low byte as two hex digits, so sum plus
    ''' checksum is a multiple of 256. For example, "#AB*" sums 65+66=131, Hex(-131) is "FFFFFF7D",
    ''' and the result is "7D", since 131+125=256. Strings shorter than three characters sum nothing
    ''' and give "00".
    ''' </summary>
    Function CalcBcc(ByRef dt As String) As String
        Dim MsgLength As Short
        Dim BccSum As Short
        Dim i As Short

        MsgLength = Len(dt)

        For i = 2 To MsgLength - 1
            BccSum += Asc(Mid$(dt, i, 1))
        Next
        ' The "00" prefix pads a zero sum, for which Hex gives "0", out to "00".
        CalcBcc = Right("00" & Hex(BccSum * -1), 2)
    End Function

End Module
