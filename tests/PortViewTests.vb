''' <summary>
''' One test a job of the window (../shared/JOBS.md 1 to 14), through clPortView's own controls,
''' against the device stand-ins that tests/run starts: a loopback on /dev/ttyUSB9 and DS18B20
''' thermometers at 25.0625 and -10.125 °C on /dev/ttyUSB8 and /dev/ttyUSB7.
''' </summary>
Public Class PortViewTests

    <Fact>
    Public Sub Start_MainWindowHoldsPortViewWithPortNamesAndDefaults()
        ' This creates the application object and calls OnCreateMainForm, as the VB application
        ' framework does at start, without running a message loop.
        Dim appType As Type = GetType(clPortView).Assembly.GetType("IOSerial.My.MyApplication")
        Dim app As Object = Activator.CreateInstance(appType, True)
        appType.GetMethod("OnCreateMainForm", PortViewHarness.NonPublic).Invoke(app, Nothing)
        Using main As Form = CType(appType.GetProperty("MainForm", PortViewHarness.NonPublic).GetValue(app), Form)
            Dim view As clPortView = main.Controls.OfType(Of clPortView)().Single()
            Dim text As Func(Of String, String) = Function(name) view.Controls.Find(name, True)(0).Text
            Assert.Equal(DockStyle.Fill, view.Dock)
            ' The list must equal GetPortNames in the same order, so it comes from the system at
            ' start.
            Assert.Equal(IO.Ports.SerialPort.GetPortNames(), CType(view.Controls.Find("Port", True)(0), ComboBox).Items.Cast(Of String)())
            Assert.Equal({"2400", "8", "None", "One", "None"}, {"BaudRate", "DataBits", "Parity", "StopBits", "Handshake"}.Select(text))
        End Using
    End Sub

    <Fact>
    Public Sub RefreshPorts_ReadsListAgainAndChoosesFirst()
        Using h As New PortViewHarness()
            Dim port As ComboBox = h.Find(Of ComboBox)("Port")
            port.Items.Clear()
            ' Button2 refills the emptied list and selects its first entry.
            h.Click("Button2")
            Assert.Equal(IO.Ports.SerialPort.GetPortNames(), port.Items.Cast(Of String)())
            Assert.Equal(0, port.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub Open_OpensChosenPortMakesLogAndSwapsButtons()
        Using h As New PortViewHarness()
            ' With no port chosen, Open must leave the port closed and Send disabled.
            h.Click("btnOpen")
            Assert.False(h.ComPort.Port.IsOpen)
            Assert.False(h.Find(Of Button)("btnSend").Enabled)

            h.Open(PortViewHarness.Loopback)
            Assert.True(h.ComPort.Port.IsOpen)
            Assert.Equal({PortViewHarness.Loopback, "2400"}, {h.ComPort.Port.PortName, h.ComPort.Port.BaudRate.ToString()})
            Assert.False(h.Find(Of GroupBox)("GroupBox1").Enabled)
            Assert.True(h.Find(Of Button)("btnClose").Enabled And h.Find(Of Button)("btnSend").Enabled)
            Assert.False(h.Find(Of Button)("btnOpen").Enabled)
            ' The log name carries the time it was made, rwyyyyMMdd_HHmmss.log. A name within 10 s
            ' of now ties the file to this Open.
            Dim made As DateTime = DateTime.ParseExact(IO.Path.GetFileName(h.LogFile()), "'rw'yyyyMMdd_HHmmss'.log'", Globalization.CultureInfo.InvariantCulture)
            Assert.InRange(Now.Subtract(made).TotalSeconds, 0, 10)
            Assert.True(IO.File.Exists(h.LogFile()))
        End Using
    End Sub

    <Fact>
    Public Sub Send_AddsChecksumEndingsAndShowsCodes()
        Using h As New PortViewHarness()
            h.Open(PortViewHarness.Loopback)
            ' With _2 and CTRL_Z checked on top of the defaults, the echo shows the whole line
            ' sent: D1, CR LF twice, then Ctrl+Z (0x1A). The -> line shows only text and checksum.
            h.Click("_2")
            h.Click("CTRL_Z")
            h.Click("btnSend")
            Dim sent As String = "$00MD1" & vbCr & vbLf & vbCr & vbLf & ChrW(&H1A)
            h.AssertOutput("->" & vbTab & "$00MD1" & vbCrLf & "<-" & vbTab & sent)

            h.Find(Of RichTextBox)("RichTextBox1").Text = ""
            h.Click("_2")
            h.Click("CTRL_Z")
            h.Click("CR")
            h.Click("LF")
            ' These clicks toggle _2, CTRL_Z, CR and LF off and Hex and CRC_NMEA on. The NMEA
            ' checksum is the XOR after the $: 0x30 Xor 0x30 Xor 0x4D = 0x4D, giving *4D.
            h.Click("Hex")
            h.Click("CRC_NMEA")
            h.Click("btnSend")
            ' The echo is shown in pieces, each with its codes, so the test waits for the last
            ' piece, D (44), before checking the first.
            Assert.True(PortViewHarness.WaitFor(Function() h.Output.EndsWith("<-" & vbTab & "D (44)" & vbCrLf)))
            Assert.StartsWith("->" & vbTab & "$00M*4D (24 30 30 4D 2A 34 44)" & vbCrLf & "<-" & vbTab & "$ (24)" & vbCrLf, h.Output)

            h.Click("Upper")
            Assert.Equal(CharacterCasing.Normal, h.Find(Of TextBox)("txtSend").CharacterCasing)

            h.Find(Of RichTextBox)("RichTextBox1").Text = ""
            h.Click("Hex")
            ' *22 is 0xC4 Xor 0xE6, the code page 1251 bytes of Д and ж. LogText reads the log in
            ' that same encoding. With Hex off, no code list follows the text.
            h.Find(Of TextBox)("txtSend").Text = "$Дж"
            h.Click("btnSend")
            h.AssertOutput("->" & vbTab & "$Дж*22" & vbCrLf & "<-" & vbTab & "$Дж*22")

            h.Find(Of RichTextBox)("RichTextBox1").Text = ""
            ' With no text, no checksum and no line ends, nothing goes out, so only the two
            ' markers are shown.
            h.Click("CheckSum")
            h.Find(Of TextBox)("txtSend").Text = ""
            h.Click("btnSend")
            Assert.Equal("->" & vbTab & vbCrLf & "<-" & vbTab, h.Output)
            ' Closing flushes the log, so the first send, with its endings, must be in the file.
            h.Click("btnClose")
            Assert.Contains("->" & vbTab & sent, h.LogText())
        End Using
    End Sub

    <Fact>
    Public Sub Receive_ShowsAnswerAndLogsEveryCharacterEvenWhenOnlyLogged()
        Using h As New PortViewHarness()
            h.Open(PortViewHarness.Loopback)
            h.Click("CheckSum")
            h.Find(Of TextBox)("txtSend").Text = "AB"
            h.Click("btnSend")
            ' With CheckSum off, AB goes out with the default CR LF and its echo is shown under
            ' <-.
            h.AssertOutput("->" & vbTab & "AB" & vbCrLf & "<-" & vbTab & "AB" & vbCrLf)

            h.Find(Of RichTextBox)("RichTextBox1").Text = ""
            ' chOnlyLog hides the echo, and the fixed 500 ms wait gives it time to arrive unseen.
            h.Click("chOnlyLog")
            h.Click("btnSend")
            PortViewHarness.WaitFor(Function() False, 500)
            Assert.Equal("->" & vbTab & "AB" & vbCrLf & "<-" & vbTab, h.Output)
            h.Click("btnClose")
            ' Four B's are in the log: the two sends and the two echoes, the hidden one included.
            Assert.Equal(4, h.LogText().Count(Function(c) c = "B"c))
        End Using
    End Sub

    <Fact>
    Public Sub BinaryProtocol_SeparatesHexBytesAppendsCrcAndShowsFrames()
        Using h As New PortViewHarness()
            h.Open(PortViewHarness.Loopback)
            h.Click("chkBin")
            Dim txtSend As TextBox = h.Find(Of TextBox)("txtSend")
            Dim refused As Func(Of Keys, Boolean) =
                Function(key)
                    Dim e As New KeyEventArgs(key)
                    GetType(Control).GetMethod("OnKeyDown", PortViewHarness.NonPublic).Invoke(txtSend, New Object() {e})
                    Return e.SuppressKeyPress
                End Function
            ' In binary mode, txtSend refuses keys that are not hex digits, such as G and ;. It
            ' accepts hex digits and Backspace.
            Assert.Equal({True, True, False, False, False}, {Keys.G, Keys.OemSemicolon, Keys.A, Keys.D7, Keys.Back}.Select(refused))
            For Each c As Char In "0A1B"
                txtSend.Text &= c
            Next
            ' A ; follows each pair of hex digits, so typing 0A1B gives 0A;1B;.
            Assert.Equal("0A;1B;", txtSend.Text)

            h.Click("btnSend")
            ' The default check is the Dallas CRC8 of the data bytes, appended as one more byte.
            ' The echoed frame follows with no <- marker.
            Dim frame As String = "0x0A;0x1B;0x" & h.View.CalculateCRC8(New Byte() {&HA, &H1B}).ToString("X2") & ";"
            h.AssertOutput("->" & vbTab & frame & vbCrLf & frame)

            h.Find(Of RichTextBox)("RichTextBox1").Text = ""
            h.Click("CRC16_RB")
            h.Click("chASC")
            txtSend.Text = "31;"
            h.Click("btnSend")
            ' CRC16 of 0x31 is appended low byte first: 0x7E, then 0x94. chASC shows the echo as
            ' characters, where 0x94 appears as U+201D.
            h.AssertOutput("->" & vbTab & "0x31;0x7E;0x94;" & vbCrLf & "<-" & vbTab & "1~" & ChrW(&H201D))

            h.Find(Of RichTextBox)("RichTextBox1").Text = ""
            h.Click("chASC")
            h.Click("chOnlyLog")
            txtSend.Text = "32;"
            h.Click("btnSend")
            PortViewHarness.WaitFor(Function() False, 500)
            ' With only the log, the echo is not shown. Yet the frame is in the log twice: once
            ' sent and once received.
            Assert.Equal("->" & vbTab & "0x32;0x3E;0x95;" & vbCrLf, h.Output)
            h.Click("btnClose")
            Assert.Equal(2, Text.RegularExpressions.Regex.Matches(h.LogText(), "0x32;0x3E;0x95;").Count)
        End Using
    End Sub

    <Fact>
    Public Sub Cycle_RepeatsSendShowsValueAndStopsOnSecondClick()
        Using h As New PortViewHarness()
            h.Open(PortViewHarness.Loopback)
            h.Find(Of TextBox)("txtSend").Text = ">00FF"
            h.Click("LF")
            h.Click("btnCikl")
            Dim valueWindow As Func(Of frmValue) = Function() Application.OpenForms.OfType(Of frmValue)().SingleOrDefault()
            ' frmValue reads the four hex digits after > as decimal: 00FF = 255, shown as 0255.
            Assert.True(PortViewHarness.WaitFor(Function() valueWindow() IsNot Nothing AndAlso valueWindow().Controls("Label1").Text = "0255"))
            ' Each send adds several > characters to the output, so this waits until sending has
            ' repeated.
            Assert.True(PortViewHarness.WaitFor(Function() h.Output.Split(">"c).Length > 6))

            ' The second click closes the value window and stops the cycle. The count must not
            ' grow in the 300 ms after that.
            h.Click("btnCikl")
            Assert.Null(valueWindow())
            Dim sends As Integer = h.Output.Split(">"c).Length
            PortViewHarness.WaitFor(Function() False, 300)
            Assert.Equal(sends, h.Output.Split(">"c).Length)
            Assert.Equal("Начать цикл", h.Find(Of Button)("btnCikl").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Close_StopsCycleClosesLogAndPortAndRestoresSettings()
        Using h As New PortViewHarness()
            h.Open(PortViewHarness.Loopback)
            h.Click("btnSend")
            ' With the defaults, the echo is $00MD1 followed by CR LF.
            h.AssertOutput("->" & vbTab & "$00MD1" & vbCrLf & "<-" & vbTab & "$00MD1" & vbCr & vbLf)
            h.Click("btnCikl")
            ' Closing while a cycle runs must stop it, close frmValue and the port, and set the
            ' controls back as they were before Open.
            h.Click("btnClose")
            Assert.True(PortViewHarness.WaitFor(Function() Not h.ComPort.Port.IsOpen))
            Assert.Empty(Application.OpenForms.OfType(Of frmValue)())
            Assert.Equal("Начать цикл", h.Find(Of Button)("btnCikl").Text)
            Assert.True(h.Find(Of GroupBox)("GroupBox1").Enabled And h.Find(Of Button)("btnOpen").Enabled)
            Assert.False(h.Find(Of Button)("btnClose").Enabled Or h.Find(Of Button)("btnSend").Enabled)
            Assert.Contains("->" & vbTab & "$00MD1", h.LogText())
        End Using
    End Sub

    <Fact>
    Public Sub Clear_EmptiesOutput()
        Using h As New PortViewHarness()
            h.Find(Of RichTextBox)("RichTextBox1").Text = "->" & vbTab & "$00MD1"
            h.Click("btnClear")
            Assert.Equal("", h.Output)
        End Using
    End Sub

    <Fact>
    Public Sub DtrAndRts_SetLinesOfOpenPort()
        Using h As New PortViewHarness()
            h.Open(PortViewHarness.Loopback)
            h.Click("DTR")
            ' Each click flips one line. From both lines on, DTR gives False/True, then RTS and
            ' DTR give True/False.
            Assert.Equal({False, True}, {h.ComPort.Port.DtrEnable, h.ComPort.Port.RtsEnable})
            h.Click("RTS")
            h.Click("DTR")
            Assert.Equal({True, False}, {h.ComPort.Port.DtrEnable, h.ComPort.Port.RtsEnable})
        End Using
    End Sub

    <Fact>
    Public Sub TypingInOutput_SendsKeysAndLfAfterEnter()
        Using h As New PortViewHarness()
            h.Open(PortViewHarness.Loopback)
            For Each key As Char In "A" & vbCr
                ' OnKeyPress is raised without inserting text, so the output holds only what comes
                ' back. Enter sends CR and then LF.
                GetType(Control).GetMethod("OnKeyPress", PortViewHarness.NonPublic).Invoke(h.Find(Of RichTextBox)("RichTextBox1"), New Object() {New KeyPressEventArgs(key)})
            Next
            h.AssertOutput("A" & vbCr & vbLf)
        End Using
    End Sub

    <Fact>
    Public Sub RequestAnswer_ShowsAnswerAndTime()
        Using h As New PortViewHarness()
            h.Open(PortViewHarness.Loopback)
            h.Click("Button1")
            ' The answer is shown with the elapsed time in parentheses at its end.
            Assert.Matches("^->\t\$00MD1\r\n<-\t->\t\$00MD1\n \(\d+\)$", h.Output)

            h.Find(Of RichTextBox)("RichTextBox1").Text = ""
            h.Click("CheckSum")
            h.Find(Of TextBox)("txtSend").Text = ""
            h.Click("Button1")
            ' With no text and no checksum, the request still runs and shows its answer part.
            Assert.StartsWith("->" & vbTab & vbCrLf & "<-" & vbTab & "->" & vbTab, h.Output)
        End Using
    End Sub

    <Fact>
    Public Sub OneWire_ReadsTemperatureOfThermometer()
        Using h As New PortViewHarness()
            h.Open("/dev/ttyUSB8")
            h.Click("Button3")
            Assert.Equal({"E0", "E0", "t=25.1"}, h.Boxes.Take(3))
            ' 25.0625 × 16 = 401 = 0x191, so the scratchpad starts 0x91, 0x1. The last byte, 0x70,
            ' is its CRC8.
            Assert.EndsWith("Ответ - 0x91;0x1;0x4B;0x46;0x7F;0xFF;0xC;0x10;0x70;", h.Boxes(3))
            ' The baud rate is back at 2400 after the 1-Wire exchange.
            Assert.Equal(2400, h.ComPort.Port.BaudRate)
        End Using
    End Sub

    <Fact>
    Public Sub OneWire_NegativeReadingAndNoDeviceOnLoopback()
        Using h As New PortViewHarness()
            h.Open("/dev/ttyUSB7")
            h.Click("Button3")
            ' -10.125 × 16 = -162 in the scratchpad, shown as -10.1.
            Assert.Equal("t=-10.1", h.Boxes(2))
            h.Click("btnClose")
            PortViewHarness.WaitFor(Function() Not h.ComPort.Port.IsOpen)
            h.Boxes.Clear()
            h.Open(PortViewHarness.Loopback)
            h.Click("Button3")
            ' The loopback echoes the reset byte F0 unchanged instead of a presence byte, so only
            ' that one box appears.
            Assert.Equal({"F0"}, h.Boxes)
        End Using
    End Sub

    <Fact>
    Public Sub CtrlZButton_SendsFixedRequestEndingInCtrlZ()
        Using h As New PortViewHarness()
            h.Open(PortViewHarness.Loopback)
            h.Click("btnCTRL_z")
            Assert.True(PortViewHarness.WaitFor(Function() h.Output.EndsWith(vbCrLf & vbCrLf & ChrW(&H1A))))
            Assert.StartsWith("GET /http://index.php?id=7 HTTP/1.1" & vbCrLf & "Host: ", h.Output)
        End Using
    End Sub

    <Fact>
    Public Sub Crc8_DallasValueOverWholeArrayOrFirstBytes()
        Using h As New PortViewHarness()
            Dim rom() As Byte = {&H2, &H1C, &HB8, &H1, 0, 0, 0, &HA2}
            ' The CRC8 of the first seven ROM bytes equals the eighth byte, A2, whether the seven
            ' are passed as a copy or as a count.
            Assert.Equal(&HA2, h.View.CalculateCRC8(rom.Take(7).ToArray()))
            Assert.Equal(&HA2, h.View.CalculateCRC8(rom, 7))
            ' Over all eight bytes, the CRC byte included, the result is 0.
            Assert.Equal(0, h.View.CalculateCRC8(rom))
        End Using
    End Sub

    <Fact>
    Public Sub ValueWindow_ShowsFourHexDigitsAfterMarkOnly()
        Using window As New frmValue(New clComPort(New IO.Ports.SerialPort()))
            Dim shown As Func(Of String, String) =
                Function(line)
                    window.uirefres(line)
                    Return window.Controls("Label1").Text
                End Function
            ' >000A gives 0010. Only the first four digits after > count, and 8000 shows as
            ' -32768. Lines without > or with fewer than four digits also show -32768.
            Assert.Equal({"0255", "-32768", "-32768", "-32768", "0010"}, {">00FF2A", ">8000", "00FF2A", ">12", ">000A"}.Select(shown))
        End Using
    End Sub
End Class
