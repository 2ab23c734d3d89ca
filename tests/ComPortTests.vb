''' <summary>
''' clComPort for a caller (../shared/JOBS.md 15 to 18) on the loopback stand-in, and the checksum
''' and parsing rules that the jobs rest on.
''' </summary>
Public Class ComPortTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh clComPort on the loopback device, where every byte written comes back
    ''' as the answer. xUnit builds the class once per test and calls Dispose afterwards, so the
    ''' port is closed again before the next test opens the same device.
    ''' </summary>
    Private ReadOnly ComPort As New clComPort(New IO.Ports.SerialPort(PortViewHarness.Loopback))

    Public Sub New()
        ComPort.Port.Open()
        ComPort.log.CreatNewLog()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ComPort.Port.Close()
        ComPort.log.Dispose()
    End Sub

    <Fact>
    Public Sub Write_SendsChecksummedLineAndAnswerArrivesAsCommand()
        Dim commands As New Concurrent.ConcurrentQueue(Of String)
        AddHandler ComPort.ReceiveComand, Sub(value) commands.Enqueue(value)
        ' The answer $00MD1 shows what the two True flags add: D1, the byte sum of $00M
        ' (0x24+0x30+0x30+0x4D = 0xD1), and a line end. The echoed line must then arrive through
        ' ReceiveComand as one command.
        ComPort.Write("$00M", True, True)
        ' The event is raised on the pump thread, not the test thread. The ConcurrentQueue takes
        ' values from that thread, and WaitFor gives them time to arrive.
        Assert.True(PortViewHarness.WaitFor(Function() commands.Count = 1))
        Assert.Equal("$00MD1", commands.Single())
    End Sub

    <Fact>
    Public Sub SendRec_WaitsForLineThatContainsText()
        Dim rec As String = Nothing
        Dim timeOut As Integer = 1000
        ' timeOut is passed by reference and comes back below the 1000 it started at. The answer
        ' must contain 00M, and here it keeps its D1 tail.
        Assert.True(ComPort.SendRec(rec, "$00M", timeOut, True, 2, True, "00M"))
        Assert.Equal("$00MD1", rec)
        Assert.InRange(timeOut, 0, 999)

        ' With the longer argument list, the same echo comes back as $00M, without the D1 the
        ' first call kept.
        Assert.True(ComPort.SendRec(rec, "$00M", 1000, True, 1, True, True, 10, "00M"))
        Assert.Equal("$00M", rec)
    End Sub

    <Fact>
    Public Sub SendRec_ModemErrorAnswerEndsAttempt()
        Dim rec As String = Nothing
        Dim start As DateTime = Now
        ' The echoed NO CARRIER must end the attempt with False well before the 3000 ms timeout
        ' runs out.
        Assert.False(ComPort.SendRec(rec, "NO CARRIER", 3000, False, 1, True, "OK"))
        Assert.InRange(Now.Subtract(start).TotalMilliseconds, 0, 2000)
    End Sub

    <Fact>
    Public Sub SendRec_BinaryAppendsCrc16AndReadsCheckedFrame()
        Dim rec() As Byte = Nothing
        ' The reply is the five bytes sent plus their CRC16, low byte first: crc And &HFF, then
        ' crc >> 8.
        Assert.True(ComPort.SendRec(rec, New Byte() {1, 3, 2, &HAA, &HBB}, 1000, 1, 0))
        Dim crc As Integer = ComPort.crc16(New Byte() {1, 3, 2, &HAA, &HBB})
        Assert.Equal(New Byte() {1, 3, 2, &HAA, &HBB, CByte(crc And &HFF), CByte(crc >> 8)}, rec)
    End Sub

    <Fact>
    Public Sub Events_CharsAndCommandsInTextModeBytesInByteMode()
        Dim chars As New Concurrent.ConcurrentQueue(Of Char)
        Dim commands As New Concurrent.ConcurrentQueue(Of String)
        Dim bytes As New Concurrent.ConcurrentQueue(Of Byte)
        AddHandler ComPort.ReceiveChar, Sub(value) chars.Enqueue(value)
        AddHandler ComPort.ReceiveComand, Sub(value) commands.Enqueue(value)
        AddHandler ComPort.ReceiveByte, Sub(value) bytes.Enqueue(value)
        ' This calls the handler by hand while nothing is waiting. The checks after it show that
        ' such an empty call adds no characters, commands or bytes.
        Dim nothingWaiting As Action = Sub() ComPort.Port_DataReceived(ComPort.Port, CType(Activator.CreateInstance(GetType(IO.Ports.SerialDataReceivedEventArgs), PortViewHarness.NonPublic, Nothing, New Object() {IO.Ports.SerialData.Chars}, Nothing), IO.Ports.SerialDataReceivedEventArgs))
        ComPort.Write("AB99", False, True)
        ' Five characters arrive: AB99 plus the CR that the third argument adds. The tail 99 is
        ' not the sum 0x83 of A and B, so no command is raised.
        Assert.True(PortViewHarness.WaitFor(Function() chars.Count = 5))
        nothingWaiting()
        Assert.Equal("AB99" & vbCr, String.Concat(chars))
        Assert.Empty(commands)

        ' In byte mode the echo reaches only ReceiveByte, and chars stays at 5. With both flags
        ' False, exactly A and B (0x41, 0x42) go out.
        ComPort.RecAsByte = True
        ComPort.Write("AB", False, False)
        Assert.True(PortViewHarness.WaitFor(Function() bytes.Count = 2))
        nothingWaiting()
        Assert.Equal(New Byte() {&H41, &H42}, bytes)
        Assert.Equal(5, chars.Count)
    End Sub

    <Fact>
    Public Sub TextChecksum_CheckedOnlyOnWholeValidTailAndStripped()
        ' AB83 passes because 0x41+0x42 = 0x83. AB84 has the wrong sum, 83 has no body before its
        ' tail, and ZZ is not hex.
        Assert.Equal({True, False, False, False}, {"AB83", "AB84", "83", "ABZZ"}.Select(Function(s) ComPort.CheckCRC(s)))
        Dim line As String = "AB83"
        Assert.True(ComPort.CheckCRC(line, True))
        Assert.Equal("AB", line)
        ' dtohc keeps the low byte as two hex digits: 5 gives 05, and 300 = 0x12C gives 2C.
        Assert.Equal({"05", "2C"}, {5, 300}.Select(Function(v) CStr(ComPort.dtohc(v))))
    End Sub

    <Fact>
    Public Sub Crc16_ModbusValueAndFrameCheck()
        Dim frame() As Byte = Text.Encoding.ASCII.GetBytes("123456789" & ChrW(&H37) & ChrW(&H4B))
        ' 0x4B37 is the published CRC-16/MODBUS check value of 123456789. The frame appends it low
        ' byte first (0x37, 0x4B), and clPortView's crc16 must agree with clComPort's.
        Assert.Equal(&H4B37, ComPort.crc16(frame.Take(9).ToArray()))
        Assert.Equal(&H4B37, New clPortView(ComPort).crc16(frame.Take(9).ToArray()))
        Assert.True(ComPort.check_crc16(frame))
        ' Changing the first digit to 0 (0x30) must make the appended CRC fail.
        frame(0) = &H30
        Assert.False(ComPort.check_crc16(frame))
    End Sub
End Class
