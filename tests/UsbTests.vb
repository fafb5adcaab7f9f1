''' <summary>
''' Tests the USB module against a sensor whose reply value comes from the FTD2XX_DUST environment
''' variable. Console output is captured so that the sent frame can be checked. The constructor sets
''' the variable and redirects the console before each test, and Dispose closes the device and
''' undoes both.
''' </summary>
Public Class UsbTests
    Implements IDisposable

    ''' <summary>
    ''' Collects everything written to the console during a test, including the logged frames that
    ''' were sent.
    ''' </summary>
    Private ReadOnly Sensor As New IO.StringWriter
    Private ReadOnly Output As IO.TextWriter = Console.Out

    Public Sub New()
        Environment.SetEnvironmentVariable("FTD2XX_DUST", "240")
        Console.SetOut(Sensor)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Usb_DeviceClose()
        Console.SetOut(Output)
        Environment.SetEnvironmentVariable("FTD2XX_DUST", Nothing)
    End Sub

    <Fact>
    Public Sub UsbModuleFindsOpensAndConfiguresTheSensor()
        Dim serial As String

        Assert.Equal(1, Usb_GetDeviceCount())
        Assert.Equal("COMM-01", Usb_GetDeviceDescription(0))
        serial = Usb_GetDeviceSerialNo(0)
        Assert.NotEqual("", serial)

        Assert.Equal(0, Usb_DeviceOpen(enumUSB_OPENTYPE.USB_OPEN_INDEX, 0))
        Assert.Equal(0, Usb_SetConfig(enumUSB_CONFIG_BAUDRATE.BAUD_38400, enumUSB_CONFIG_PARITY.PARITY_NONE, enumUSB_CONFIG_DATA_BITS.DATA_8, enumUSB_CONFIG_STOP_BITS.STOP_1))
        Assert.Equal(0, Usb_DeviceClose())
        Assert.Equal(0, Usb_DeviceOpen(enumUSB_OPENTYPE.USB_OPEN_SERIALNO, serial))
        Assert.Equal(0, Usb_DeviceClose())
        Assert.Equal(0, Usb_DeviceOpen(enumUSB_OPENTYPE.USB_OPEN_DESCRIPTION, "COMM-01"))
    End Sub

    <Fact>
    Public Sub EachOpenOverloadRefusesTheOtherModes()
        ' Index mode takes a number, while serial and description modes take a string, so each
        ' mismatched pair comes back as FT_INVALID_PARAMETER.
        Assert.Equal(FTD2XX.FT_RESULT_t.FT_INVALID_PARAMETER, CType(Usb_DeviceOpen(enumUSB_OPENTYPE.USB_OPEN_SERIALNO, 0), FTD2XX.FT_RESULT_t))
        Assert.Equal(FTD2XX.FT_RESULT_t.FT_INVALID_PARAMETER, CType(Usb_DeviceOpen(enumUSB_OPENTYPE.USB_OPEN_DESCRIPTION, 0), FTD2XX.FT_RESULT_t))
        Assert.Equal(FTD2XX.FT_RESULT_t.FT_INVALID_PARAMETER, CType(Usb_DeviceOpen(enumUSB_OPENTYPE.USB_OPEN_INDEX, "COMM-01"), FTD2XX.FT_RESULT_t))
    End Sub

    <Fact>
    Public Sub ACommandFrameCarriesItsBccAndTheReplyComesBackWhole()
        Dim value As String = ""

        Assert.Equal("7D", CalcBcc(Chr(2) & "AB" & Chr(3)))
        Usb_DeviceOpen(enumUSB_OPENTYPE.USB_OPEN_DESCRIPTION, "COMM-01")

        Assert.Equal(EnumCOMM_RESPONSE.COMM_RES_OK, Send_RMD())
        Assert.Equal(EnumCOMM_RESPONSE.COMM_RES_OK, GetReceiveData(value, 500))

        ' The log writes control characters as <STX> and <ETX>, and the 1D after RMD is the
        ' frame's checksum.
        Assert.Contains("FTD2XX < <STX>RMD1D<ETX>", Sensor.ToString())
        ' The reply carries the 240 from FTD2XX_DUST as 0240 between its start and end characters.
        Assert.Equal(Chr(2) & "0,0240DE" & Chr(3), value)
    End Sub

    <Fact>
    Public Sub WithNoReplyOrNoOpenDeviceTheCommandsTimeOut()
        Dim value As String = ""
        Dim watch As Stopwatch

        Usb_DeviceOpen(enumUSB_OPENTYPE.USB_OPEN_DESCRIPTION, "COMM-01")
        watch = Stopwatch.StartNew()
        Assert.Equal(EnumCOMM_RESPONSE.COMM_RES_TIMEOUT, GetReceiveData(value, 300))
        ' The wait lasts at least the 300 ms timeout and ends well within a second.
        Assert.InRange(watch.ElapsedMilliseconds, 300, 1000)
        Assert.Equal("", value)

        ' Once the device is closed, both sending and receiving report a timeout.
        Usb_DeviceClose()
        Assert.Equal(EnumCOMM_RESPONSE.COMM_RES_TIMEOUT, Send_RMD())
        Assert.Equal(EnumCOMM_RESPONSE.COMM_RES_TIMEOUT, GetReceiveData(value, 300))
    End Sub
End Class
