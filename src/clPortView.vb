''' <summary>
''' Serial terminal window built around a clComPort passed to the constructor: it opens and closes
''' the port with settings from the combo boxes, sends typed text or semicolon-separated hex bytes
''' with optional checksums and line endings, and shows and logs each received byte or character.
''' Received data arrives through the ReceiveByte and ReceiveChar events, which hand display work to
''' RichTextBox1 with Invoke while f_ui marks that a handler is running; closing runs on a separate
''' thread that waits for f_ui to clear. A second group of routines drives a single-wire bus through
''' the same port by switching the baud rate, to 9600 for reset and to 115200 for bit slots where
''' each bit is one UART byte, and Button3 uses them to read a temperature frame. While the cycle
''' button is active, a timer repeats btnSend_Click at a set interval.
''' </summary>
Public Class clPortView

    'Вновь созданные элементы
    Dim thread_close As New Threading.Thread(AddressOf comclose)
    ''' <summary>
    ''' True while a receive handler is logging and updating the display; comclose polls it and
    ''' closes the port only once it is False again.
    ''' </summary>
    Dim f_ui As Boolean = False
    ''' <summary>
    ''' Start time of the last Button3 run, used only for the elapsed-time debug prints.
    ''' </summary>
    Dim START As DateTime
    ''' <summary>
    ''' Value window opened while the send cycle runs; btnCikl_Click closes and clears it when the
    ''' cycle stops.
    ''' </summary>
    Dim fval As frmValue = Nothing
    ''' <summary>
    ''' txtSend's length after its last change, so that txtSend_TextChanged sees a deletion.
    ''' </summary>
    Dim len_txtSend As Integer = 0

    ''' <summary>
    ''' WithEvents so the ReceiveByte and ReceiveChar handlers below are wired to whatever clComPort
    ''' the constructor receives.
    ''' </summary>
    Private WithEvents comport As clComPort

    ''' <summary>
    ''' Control.Invoke needs a delegate matching each UI routine's signature; received characters
    ''' and bytes reach RichTextBox1 on its own thread through these two.
    ''' </summary>
    Private Delegate Sub delegatUIText(ByVal val As Char)
    Private Delegate Sub delegatUITextbyte(ByVal val As Byte)

    ''' <summary>
    ''' Lets comclose, which runs on thread_close, have in_thread_close run on the form's thread.
    ''' </summary>
    Private Delegate Sub delegat_comclose()

    Public Sub New(ByVal _comport As clComPort)

        ' Обязательный вызов для конструктора.
        InitializeComponent()

        ' Assigned only after InitializeComponent, which is why DTR_CheckedChanged and
        ' RTS_CheckedChanged check for Nothing: events raised while the designer sets up controls
        ' come before this line.
        comport = _comport

        ' Добавление списка порттов в ComBox
        Port.Items.AddRange(IO.Ports.SerialPort.GetPortNames())
        ' Enum.GetNames lists names in value order, so index 0 of Parity is None and index 1 of
        ' StopBits is One; btnOpen_Click parses these texts back with Enum.Parse, so the items
        ' must stay the exact enum names.
        Parity.Items.AddRange([Enum].GetNames(GetType(IO.Ports.Parity)))
        StopBits.Items.AddRange([Enum].GetNames(GetType(IO.Ports.StopBits)))

        Parity.SelectedIndex = 0
        StopBits.SelectedIndex = 1

        ' Index 0 set below is None for Handshake as well.
        Handshake.Items.AddRange([Enum].GetNames(GetType(IO.Ports.Handshake)))

        txtSend.CharacterCasing = CharacterCasing.Upper

        'Закладка1. Комбо боксы
        Handshake.SelectedIndex = 0

        BaudRate.SelectedIndex = 3

    End Sub

#Region "Контрольная суммы"

    ''' <summary>
    ''' Formats a value as hex with at least two digits by prefixing a zero below 16, so 10 gives
    ''' "0A" and 255 gives "FF"; every hex byte shown or logged goes through it.
    ''' </summary>
    Private Function dtohc(ByVal val As Integer)
        'Вставка в начало в ноля если нехватает
        If val < 16 Then
            Return "0" + val.ToString("X")
        Else
            Return val.ToString("X")
        End If
    End Function

    ''' <summary>
    ''' Additive checksum: the Asc codes of all characters are summed, only the low byte is kept and
    ''' it is appended as two hex digits. "AB" gives 65 + 66 = 131 = &amp;H83, so the result is
    ''' "AB83"; an empty string gives "00".
    ''' </summary>
    Private Function AddCRC(ByVal val As String) As String
        Dim sum As Long = 0

        For Each c As Char In val
            sum += Asc(c)
        Next
        sum = sum And &HFF

        Return val + dtohc(sum)
    End Function

#End Region 'Для бинарного протокола

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click

        ' Text mode writes the typed string as characters, optionally with a checksum and line
        ' endings; binary mode below parses hex bytes instead.
        If chkBin.Checked = False Then
            Dim textsend As String = txtSend.Text

            If CheckSum.Checked Then
                If CRC_NMEA.Checked Then
                    Dim Check As Integer = 0
                    Dim i As Integer = 0
                    ' The XOR takes each character's code page 1251 byte, as sent, from index 1 on, so
                    ' the first character (such as '$') is left out. "$00M" becomes "$00M*4D".
                    For i = 1 To textsend.Length - 1
                        Check = Check Xor System.Text.Encoding.GetEncoding(1251).GetBytes(textsend(i))(0)
                    Next
                    textsend = textsend + "*"
                    ' X2 keeps the checksum two digits wide, the same width dtohc produces.
                    textsend = textsend + Check.ToString("X2")
                Else
                    textsend = AddCRC(textsend)
                End If
            End If

            'Отображение в хексе
            Dim str_hex As String = ""

            ' Builds the space-separated hex dump shown after the text in Hex mode, so "AB"
            ' becomes "41 42".
            For Each c As Char In textsend
                str_hex += dtohc(Asc(c)) + " "
            Next
            'Удаление последнего пробела
            If str_hex.Length > 0 Then str_hex = str_hex.Remove(str_hex.Length - 1, 1)

            'Добавление в Многострочник
            Dim s As String
            ' With Hex on, the sent line shows text and hex codes; without it, "<-" and a tab are
            ' appended so characters shown by UIText continue on that line after the marker.
            If Hex.Checked Then

                s = String.Format("->{2}{0} ({1})" + vbNewLine, textsend, str_hex, vbTab)

            Else
                s = String.Format("->{1}{0}" + vbNewLine, textsend, vbTab)
                s += "<-" + vbTab
            End If


            RichTextBox1.Text += s

            ' Кодировка на русскую кириллицу (Windows-1251)
            comport.Port.Encoding = System.Text.Encoding.GetEncoding(1251)
            ' With code page 1251 set, Port.Write turns each character into its 1251 byte;
            ' DiscardOutBuffer drops anything still pending so only this message goes out.
            comport.Port.DiscardOutBuffer()


            If CR.Checked Then textsend += vbCr
            If LF.Checked Then textsend += vbLf
            ' _2 repeats the chosen terminator, so CR and LF both checked with _2 send CR LF CR
            ' LF.
            If _2.Checked Then
                If CR.Checked Then textsend += vbCr
                If LF.Checked Then textsend += vbLf
            End If

            If CTRL_Z.Checked Then
                ' Chr(&H1A) is Ctrl+Z, added after the line endings when CTRL_Z is checked.
                Const Z1A As Char = Chr(&H1A)
                textsend += Z1A
            End If

            ' Receive events are turned on so the reply reaches the ReceiveChar or ReceiveByte
            ' handler.
            comport.EnableEventReceived = True

            ' Ожидание исходящих сообщений
            If NumericUpDown1.Value > 0 Then
                ' When NumericUpDown1 is above zero each character is written separately with a
                ' sleep of that many milliseconds after it; otherwise the whole string goes in one
                ' Write.
                Dim a As String
                For Each ch As Char In textsend
                    a = ch
                    comport.Port.Write(a)
                    Debug.Print("{0} {1}", ch, Asc(ch))

                    System.Threading.Thread.Sleep(NumericUpDown1.Value)
                Next
            Else
                comport.Port.Write(textsend)
            End If

            ' Spins until the driver's output buffer is empty, so the log entry below follows the
            ' actual transmission; the UI thread is blocked meanwhile.
            While (comport.Port.BytesToWrite > 0)
            End While
            comport.log.WriteLine("->" + vbTab + textsend)


        Else

            ' получаем из автоматического текстового окна строку передаваемых байтов
            Dim tWords() As String = txtSend.Text.Split(CChar(";"))
            ' Binary mode parses the pieces between semicolons as hex bytes; pieces that fail to
            ' parse, including the empty piece after a trailing ";", are skipped, so "0A;1B;"
            ' yields &H0A, &H1B.
            Dim alData As New ArrayList

            ' разбиваем строку на байты
            For Each s As String In tWords
                Try
                    alData.Add(System.Convert.ToByte(s, 16))
                Catch ex As Exception
                End Try
            Next

            ' если есть что передавать, то ...
            If alData.Count > 0 Then
                ' CRC8 appends one byte computed over the data; CRC16 appends two, low byte first,
                ' because BitConverter.GetBytes on an Integer is little-endian on this platform
                ' and only its first two bytes are used.
                If CheckSum.Checked Then
                    If CRC8_RB.Checked Then
                        Dim CRC_8 As Byte
                        CRC_8 = CalculateCRC8(CType(alData.ToArray(GetType(System.Byte)), Byte()))
                        alData.Add(CRC_8)
                    End If
                    If CRC16_RB.Checked Then
                        Dim crc16 As Byte()
                        crc16 = BitConverter.GetBytes(Me.crc16(CType(alData.ToArray(GetType(Byte)), Byte())))
                        alData.Add(crc16(0))
                        alData.Add(crc16(1))
                    End If
                End If

                ' The display line lists each byte as "0xNN;" and ends with CRLF.
                Dim s As String = "->" + vbTab
                ' выводим на экран в текстбокс
                For I As Integer = 0 To alData.Count - 1
                    s = s + "0x" + dtohc(CType(alData.Item(I), Byte)) + ";"
                Next
                s = s + vbCrLf

                ' With chASC on, a "<-" marker starts the line where received characters will
                ' appear.
                If chASC.Checked Then s += "<-" + vbTab

                RichTextBox1.Text = RichTextBox1.Text + s

                comport.Port.Encoding = System.Text.Encoding.GetEncoding(1251)
                comport.Port.DiscardOutBuffer()

                comport.EnableEventReceived = True

                ' передаем данные в последовательный порт
                Dim _dataout() As Byte = CType(alData.ToArray(GetType(Byte)), Byte())
                comport.Port.Write(_dataout, 0, _dataout.Length)

                While (comport.Port.BytesToWrite > 0)
                End While

                ' Logs the display line, which already ends in CRLF.
                comport.log.WriteLine("->" + vbTab + s)

            End If

        End If

    End Sub

#Region "Контрольная суммы"
    ''' <summary>
    ''' One step of an 8-bit CRC: the data byte is XORed with the running CRC, and for each set bit
    ''' of that result a fixed constant for that bit position is XORed into a fresh CRC, so the
    ''' output depends only on data Xor crc. CRC8(1, 0) gives &amp;H5E.
    ''' </summary>
    Function CRC8(ByVal _data As Byte, ByVal _crc As Byte) As Byte

        Dim temp As Byte = CByte(_data Xor _crc)
        _crc = 0
        If (temp And CByte(1)) Then _crc = CByte(_crc Xor &H5E)
        If (temp And CByte(2)) Then _crc = CByte(_crc Xor &HBC)
        If (temp And CByte(4)) Then _crc = CByte(_crc Xor &H61)
        If (temp And CByte(8)) Then _crc = CByte(_crc Xor &HC2)
        If (temp And CByte(16)) Then _crc = CByte(_crc Xor &H9D)
        If (temp And CByte(32)) Then _crc = CByte(_crc Xor &H23)
        If (temp And CByte(64)) Then _crc = CByte(_crc Xor &H46)
        If (temp And CByte(128)) Then _crc = CByte(_crc Xor &H8C)

        Return _crc
    End Function

    ''' <summary>
    ''' Reflected 16-bit CRC starting at &amp;HFFFF: each byte is XORed into the low bits, then
    ''' eight right shifts follow, each XORing in &amp;HA001 when the bit shifted out was 1. The
    ''' value never exceeds &amp;HFFFF, and an empty array returns &amp;HFFFF.
    ''' </summary>
    Public Function crc16(ByVal modbusFrame() As Byte) As Integer
        Dim crc As Integer
        Dim index As Integer
        Dim Bit As Integer

        crc = &HFFFF
        For index = 0 To modbusFrame.GetUpperBound(0)
            crc = crc Xor modbusFrame(index)

            For Bit = 0 To 7
                If crc And 1 Then
                    crc = (crc >> 1) Xor &HA001
                Else
                    crc = crc >> 1
                End If
            Next Bit
        Next index
        Return crc
    End Function

    ''' <summary>
    ''' Folds CRC8 over every byte starting from 0; an empty array gives 0.
    ''' </summary>
    Function CalculateCRC8(ByVal vals As Byte()) As Byte
        Dim Val As Byte = &H0
        For Each s As Byte In vals
            Val = CRC8(s, Val)
        Next
        Return Val
    End Function

    ''' <summary>
    ''' Same fold over only the first len bytes; SendRec_Wire1 uses it on all bytes but the last,
    ''' which must equal the result.
    ''' </summary>
    Function CalculateCRC8(ByVal vals As Byte(), ByVal len As Integer) As Byte
        Dim Val As Byte = &H0

        For i As Integer = 0 To len - 1
            Val = CRC8(vals(i), Val)
        Next

        Return Val
    End Function

#End Region

    ''' <summary>
    ''' Toggles whether txtSend forces upper case; chkBin_Click locks it on in binary mode.
    ''' </summary>
    Private Sub Upper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Upper.Click
        If Upper.Checked Then
            txtSend.CharacterCasing = CharacterCasing.Upper
        Else
            txtSend.CharacterCasing = CharacterCasing.Normal
        End If
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        RichTextBox1.Text = ""
    End Sub

#Region "Открытие и закрытие порта"

    ''' <summary>
    ''' Runs on thread_close. It first waits in 100 ms steps while a receive handler is active, so
    ''' the port is not closed under a handler that is still logging or invoking; being off the UI
    ''' thread lets that handler's Invoke complete. If Close throws, the message is shown and the
    ''' port list is refreshed on the form's thread through Invoke.
    ''' </summary>
    Public Sub comclose()

        Do While (f_ui = True)
            Threading.Thread.Sleep(100)
        Loop

        If f_ui = False Then
            With comport
                If comport.Port.IsOpen Then

                    Try
                        .Port.Close()
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                        Invoke(New delegat_comclose(AddressOf in_thread_close))
                    End Try

                End If

            End With
        End If

    End Sub
    ''' <summary>
    ''' Reloads the port names and selects the first one, if any; it touches controls, so it must
    ''' run on the form's thread.
    ''' </summary>
    Private Sub in_thread_close()

        Port.Items.Clear()
        Port.Items.AddRange(IO.Ports.SerialPort.GetPortNames())
        If Port.Items.Count > 0 Then Port.SelectedIndex = 0

    End Sub
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            ' A running send cycle is stopped first so Timer1 no longer calls btnSend_Click on a
            ' closing port.
            If btnCikl.Tag = True Then
                btnCikl_Click(Nothing, Nothing)
            End If

            'Закрытие файла
            comport.log.CloseLog()

            'Заглушка событий прием
            comport.EnableEventReceived = False

            ' A Thread object cannot be started twice, so each close gets a new one; the controls
            ' below are updated at once without waiting for it to finish.
            thread_close = New Threading.Thread(AddressOf comclose)
            thread_close.Start()

            GroupBox1.Enabled = True
            btnOpen.Enabled = True
            btnClose.Enabled = False
            btnSend.Enabled = False
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Try
            With comport.Port
                ' A new log is created on every open, paired with CloseLog in btnClose_Click.
                comport.log.CreatNewLog()

                ' Открытие порта
                If .IsOpen = False Then
                    ' Settings are applied only while the port is closed; an already open port
                    ' keeps its own. Enum.Parse throws on text that is not an enum name, and the
                    ' catch below then shows the message and leaves the buttons unchanged.
                    .DataBits = System.Convert.ToInt32(DataBits.Value)
                    Dim ent As Integer
                    ent = [Enum].Parse(GetType(IO.Ports.Parity), Parity.Text)
                    .Parity = ent
                    ent = [Enum].Parse(GetType(IO.Ports.StopBits), StopBits.Text)
                    .StopBits = ent

                    .PortName = Port.Text
                    ' BaudRate.Text is converted implicitly, so non-numeric text throws into the
                    ' same catch.
                    .BaudRate = BaudRate.Text
                    ent = [Enum].Parse(GetType(IO.Ports.Handshake), Handshake.Text)

                    .Handshake = ent

                    'Управление линиями пина обмена данными между последовательными портами и модемами. 
                    'Нужно включить чтобы ком цеплять к флэшки
                    .DtrEnable = True 'Data Terminal Ready 
                    .RtsEnable = True 'Request To Send

                    .Open()
                End If
            End With

            'Заглушка событий прием
            comport.EnableEventReceived = True
            ' Settings stay locked while the port is open and are unlocked in btnClose_Click.
            GroupBox1.Enabled = False
            btnOpen.Enabled = False
            btnClose.Enabled = True
            btnSend.Enabled = True

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

#End Region

#Region "Функции на списки"
    ''' <summary>
    ''' Shows one received character. In Hex mode it gets its own line with its hex code, so "A"
    ''' becomes "&lt;-", a tab, then "A (41)"; otherwise it is appended raw so text flows as
    ''' received. Moving the caret to the end and scrolling keeps the latest data visible, and
    ''' exceptions are swallowed so a display failure does not reach the receiving side.
    ''' </summary>
    Private Sub UIText(ByVal val As Char)
        Try 'Вывод на экран полученных значений
            Dim s As String

            'Символ в HEX
            Dim str_hex As String = dtohc(Asc(val))

            If Hex.Checked Then
                s = String.Format("<-{2}{0} ({1})" + vbNewLine, val, str_hex, vbTab)
            Else
                s = val
            End If

            'Добавление значения
            RichTextBox1.Text += s


            'Прокрутка
            RichTextBox1.SelectionStart = RichTextBox1.TextLength
            RichTextBox1.ScrollToCaret()

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Shows one received byte as "0xNN;", so 10 gives "0x0A;", unless chOnlyLog is checked;
    ''' comport_ReceiveByte has already written the log entry.
    ''' </summary>
    Private Sub UITextbyte(ByVal val As Byte)
        Try 'Вывод на экран полученных значений
            Dim s As String = "0x" + dtohc(val) + ";"

            If chOnlyLog.Checked = True Then Exit Sub
            'Добавление значения
            RichTextBox1.Text += s

            'Прокрутка
            RichTextBox1.SelectionStart = RichTextBox1.TextLength
            RichTextBox1.ScrollToCaret()

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' f_ui stays True across the log write and the synchronous Invoke, so comclose cannot close
    ''' the port until the display update is done.
    ''' </summary>
    Private Sub comport_ReceiveByte(ByVal value As Byte) Handles comport.ReceiveByte
        f_ui = True
        ' Every byte goes to the log, even when only-log suppresses the display.
        comport.log.Write("0x" + dtohc(value) + ";")
        RichTextBox1.Invoke(New delegatUITextbyte(AddressOf UITextbyte), value)
        f_ui = False
    End Sub
    ''' <summary>
    ''' Unlike the byte handler, this one checks only-log itself and skips the Invoke altogether
    ''' when it is set.
    ''' </summary>
    Private Sub comport_ReceiveChar(ByVal value As Char) Handles comport.ReceiveChar
        f_ui = True
        comport.log.Write(value)

        If chOnlyLog.Checked = False Then
            RichTextBox1.Invoke(New delegatUIText(AddressOf UIText), value)
        End If

        f_ui = False
    End Sub
#End Region

#Region "Интерфейс клиента"

    ''' <summary>
    ''' In binary mode only keys that can form hex bytes or edit the text get through: digits, A–F,
    ''' Backspace, Delete and the Left and Right arrows. Everything else is suppressed before it
    ''' reaches txtSend, and the semicolons are added by txtSend_TextChanged rather than typed.
    ''' </summary>
    Private Sub txtSend_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSend.KeyDown
        If chkBin.Checked Then
            Dim ignore As Boolean = True
            If e.KeyCode >= Keys.D0 And e.KeyCode <= Keys.D9 Then ignore = False
            If e.KeyCode >= Keys.NumPad0 And e.KeyCode <= Keys.NumPad9 Then ignore = False

            If e.KeyCode >= Keys.NumPad1 And e.KeyCode <= Keys.NumPad6 Then ignore = False
            If e.KeyCode >= Keys.A And e.KeyCode <= Keys.F Then ignore = False

            If e.KeyCode = Keys.Back Then ignore = False
            If e.KeyCode = Keys.Delete Then ignore = False
            If e.KeyCode = Keys.Left Then ignore = False
            If e.KeyCode = Keys.Right Then ignore = False

            ' Under the layout named here every key code above 64 is refused with a beep, so A–F
            ' and the numeric keypad keys (codes 96 to 105) are rejected too, while top-row digits
            ' and the editing keys still pass.
            If InputLanguage.CurrentInputLanguage.LayoutName = "Русская" Then
                If e.KeyValue > 64 Then
                    ignore = True
                    Beep()
                End If
            End If

            e.SuppressKeyPress = ignore
        End If
    End Sub

#End Region

#Region "Закладка Win1"

    ''' <summary>
    ''' Switching modes resets the options that do not apply. Binary mode forces upper case, clears
    ''' and disables CR and LF, checks CheckSum and enables only the CRC8 and CRC16 choices; text
    ''' mode does the reverse. RecAsByte follows chASC in binary mode and is False in text mode, and
    ''' txtSend is cleared so text typed for one mode is not parsed by the other.
    ''' </summary>
    Private Sub chkBin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBin.Click

        'Если бинарное- выкл. 
        If chkBin.Checked Then
            Upper.Enabled = False
            Upper.Checked = True

            CR.Checked = False
            CR.Enabled = False
            LF.Checked = False
            LF.Enabled = False
            CheckSum.Checked = True

            comport.RecAsByte = Not chASC.Checked

            CRC8_RB.Enabled = True
            CRC16_RB.Enabled = True

            CRC_NMEA.Enabled = False
        Else
            CRC_NMEA.Enabled = True
            CRC8_RB.Enabled = False
            CRC16_RB.Enabled = False

            Upper.Enabled = True
            CR.Enabled = True
            LF.Enabled = True
            CheckSum.Enabled = True
            Hex.Enabled = True

            comport.RecAsByte = False
        End If

        txtSend.Text = ""

    End Sub
    Private Sub txtSend_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSend.TextChanged
        If chkBin.Checked Then
            If txtSend.Text.Length > 0 Then
                Dim cClk As Integer = 0
                Dim cBt As Integer = 2

                ' Looks only at the last two characters. When both are hex digits, a ';' is
                ' appended as the text grows, so typing "0A1B" becomes "0A;1B;", and Backspace can
                ' remove a separator. Setting Text raises this handler again, but then the last two
                ' characters are a digit and ';', so nothing more is appended.
                For i As Integer = txtSend.Text.Length - 1 To 0 Step -1
                    If txtSend.Text.Substring(i, 1) <> ";" Then
                        cClk = cClk + 1
                    End If

                    cBt = cBt - 1
                    If cBt = 0 Then
                        Exit For
                    End If
                Next

                If cClk = 2 And txtSend.TextLength > len_txtSend Then
                    txtSend.Text = txtSend.Text + ";"
                End If

                txtSend.SelectionStart = txtSend.TextLength
                txtSend.ScrollToCaret()
            End If
        End If
        ' Recorded in both modes, so the growth check compares against the length after any ";"
        ' was added.
        len_txtSend = txtSend.TextLength
    End Sub

    ''' <summary>
    ''' The text branch differs from btnSend_Click: there is no NMEA option, no doubled terminator,
    ''' no Ctrl+Z and no per-character delay, and the exchange goes through comport.SendRec. The
    ''' binary branch repeats btnSend_Click's binary path.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        If chkBin.Checked = False Then
            Dim textsend As String = txtSend.Text

            If CheckSum.Checked Then
                textsend = AddCRC(textsend)
            End If

            'Отображение в хексе
            Dim str_hex As String = ""

            For Each c As Char In textsend
                str_hex += dtohc(Asc(c)) + " "
            Next
            'Удаление последнего пробела
            If str_hex.Length > 0 Then str_hex = str_hex.Remove(str_hex.Length - 1, 1)

            'Добавление в Многострочник
            Dim s As String
            If Hex.Checked Then

                s = String.Format("->{2}{0} ({1})" + vbNewLine, textsend, str_hex, vbTab)

            Else
                s = String.Format("->{1}{0}" + vbNewLine, textsend, vbTab)
                s += "<-" + vbTab
            End If


            RichTextBox1.Text += s

            ' Кодировка на русскую кириллицу (Windows-1251)
            comport.Port.Encoding = System.Text.Encoding.GetEncoding(1251)
            comport.Port.DiscardOutBuffer()


            If CR.Checked Then textsend += vbCr
            If LF.Checked Then textsend += vbLf

            For Each ch As Char In textsend
                Debug.Print("{0} {1}", ch, Asc(ch))
            Next

            ' Ожидание исходящих сообщений
            comport.EnableEventReceived = False
            ' Receive events are off, so incoming data is left to SendRec and not to the display
            ' handlers; Response and lenR, which starts at 2000, are shown after the call.
            Dim Response As String = ""
            Dim lenR As Integer = 2000
            comport.SendRec(Response, textsend, lenR, False, 1, False, New String() {vbCr})

            RichTextBox1.Text += "->" + vbTab + Response + " (" + lenR.ToString + ")"

        Else

            ' получаем из автоматического текстового окна строку передаваемых байтов
            Dim tWords() As String = txtSend.Text.Split(CChar(";"))
            Dim alData As New ArrayList

            ' разбиваем строку на байты
            For Each s As String In tWords
                Try
                    alData.Add(System.Convert.ToByte(s, 16))
                Catch ex As Exception
                End Try
            Next

            ' если есть что передавать, то ...
            If alData.Count > 0 Then
                If CheckSum.Checked Then
                    If CRC8_RB.Checked Then
                        Dim CRC_8 As Byte
                        CRC_8 = CalculateCRC8(CType(alData.ToArray(GetType(System.Byte)), Byte()))
                        alData.Add(CRC_8)
                    End If
                    If CRC16_RB.Checked Then
                        Dim crc16 As Byte()
                        crc16 = BitConverter.GetBytes(Me.crc16(CType(alData.ToArray(GetType(Byte)), Byte())))
                        alData.Add(crc16(0))
                        alData.Add(crc16(1))
                    End If
                End If

                Dim s As String = "->" + vbTab
                ' выводим на экран в текстбокс
                For I As Integer = 0 To alData.Count - 1
                    s = s + "0x" + dtohc(CType(alData.Item(I), Byte)) + ";"
                Next
                s = s + vbCrLf
                RichTextBox1.Text = RichTextBox1.Text + s

                comport.Port.Encoding = System.Text.Encoding.GetEncoding(1251)
                comport.Port.DiscardOutBuffer()

                comport.EnableEventReceived = True

                ' передаем данные в последовательный порт
                Dim _dataout() As Byte = CType(alData.ToArray(GetType(Byte)), Byte())
                comport.Port.Write(_dataout, 0, _dataout.Length)

                While (comport.Port.BytesToWrite > 0)
                End While

                comport.log.WriteLine("->" + vbTab + s)

            End If

        End If
    End Sub

    ''' <summary>
    ''' Same refresh as in_thread_close, here run directly on the UI thread.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        'Обновление списка портов
        Port.Items.Clear()
        Port.Items.AddRange(IO.Ports.SerialPort.GetPortNames())
        If Port.Items.Count > 0 Then Port.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Unlike dtohc there is no zero padding, so &amp;H05 gives "0x5;".
    ''' </summary>
    Private Function convert_array_byte_to_string(ByVal buf() As Byte) As String
        Dim tmpstr As String = ""

        For Each vl As Byte In buf
            tmpstr += "0x" + vl.ToString("X") + ";"
        Next

        Return tmpstr
    End Function

    ''' <summary>
    ''' The bus routines switch the port to 9600 and 115200, so the current rate is saved here and
    ''' restored at the end.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        ' 0. Установка скорости wire1
        Dim to_baid As Integer = comport.Port.BaudRate

        START = Now
        ' 1. Цикл
        Dim Cikl As Integer = 1
        Dim cnt_T_complit As Integer = 0
        Dim cnt_T_err As Integer = 0
        While Cikl <> 0
            Cikl -= 1
            ' 2. Запрос на преобразование температуры - 0xCC,0x44 без ответа
            Dim Comand() As Byte = {&HCC, &H44}
            Dim REC() As Byte
            ' The first exchange sends the two command bytes with no reply bytes; Wait_1 makes
            ' SendRec_Wire1 poll single bits for up to 1000 ms until one reads as 1.
            If SendRec_Wire1(Comand, 0, REC, True, 1000) Then
                Debug.Print("1.Time=" & Now.Subtract(START).TotalMilliseconds)
                ' 3. Запрос на получения температуры - 0xCC,0xBE и Ответ
                Comand(1) = &HBE
                ' The second exchange reads nine bytes and succeeds only when the ninth equals
                ' CRC8 of the first eight.
                If SendRec_Wire1(Comand, 9, REC) Then
                    Debug.Print("2.Time=" & Now.Subtract(START).TotalMilliseconds)
                    ' Температура
                    Dim Temper As Single
                    ' Bytes 0 and 1 form a 16-bit value, low byte first, in sixteenths of a
                    ' degree. A set top bit means negative: the value is negated by two's
                    ' complement, bits 4 to 10 give whole degrees and bits 0 to 3 the sixteenths.
                    ' &H0550 gives 85; &HFF5E becomes &H00A2, so the result is −10 − 2 × 0.0625 =
                    ' −10.125.
                    Dim int_T As Integer = CType(REC(1), Integer)
                    int_T = int_T << 8
                    int_T += REC(0)
                    If (int_T And &H8000) = &H8000 Then
                        int_T = int_T Xor &HFFFF
                        int_T += 1
                        Temper = -((int_T And &H7F0) >> 4)
                        Temper -= (int_T And &HF) * 0.0625
                    Else
                        Temper = (int_T And &H7F0) >> 4
                        Temper += (int_T And &HF) * 0.0625
                    End If

                    MessageBox.Show("t=" + Math.Round(Temper, 1).ToString)

                    'ID устройства
                    Dim ID As Long = 0
                    ' ID is built from bytes 1 to 6, byte 1 lowest, each shifted 8 bits further
                    ' than the one before.
                    For i As Integer = 1 To 6
                        Dim b_c As Long = CType(REC(i), Long)
                        ID += b_c << (8 * (i - 1))
                    Next
                    cnt_T_complit += 1
                    MessageBox.Show(String.Format("Тип устройства - 0x{0}{1} ID устройства - {2}{1} Контрольная сумма - 0x{3}{1} Ответ - {4}", REC(0).ToString("X"), vbCrLf, ID.ToString, REC(8).ToString("X"), convert_array_byte_to_string(REC)))
                Else
                    cnt_T_err += 1
                End If
            End If
        End While
        System.Threading.Thread.Sleep(2)

        ' 10. Установка бадрейта
        comport.Port.BaudRate = to_baid

    End Sub

    ''' <summary>
    ''' Bus reset: with receive events off the input buffer is drained, the port is set to 9600 and
    ''' &amp;HF0 is written, and the first byte read back decides the result. An echo equal to
    ''' &amp;HF0 returns False, any other value returns True, and no byte within 500 ms returns
    ''' False. Receive events are turned back on before every return.
    ''' </summary>
    Private Function Wire1_Device_Reset() As Boolean
        Dim str_present As Integer
        Dim start_timer As DateTime
        Dim comand() As Byte = {&HF0}

        ' очистка приемного буфера порта
        comport.EnableEventReceived = False

        If comport.Port.BytesToRead <> 0 Then
            While (comport.Port.BytesToRead > 0)
                Dim str As Integer = comport.Port.ReadChar()
            End While
        End If

        System.Threading.Thread.Sleep(1)

        'Установка бадрейта
        comport.Port.BaudRate = 9600

        ' передача даных в последовательный порт
        comport.Port.Write(comand, 0, comand.Length)

        While (comport.Port.BytesToWrite > 0)
        End While
        start_timer = Now
        ' Busy-waits on the clock; the timeout path re-enables events itself because it returns
        ' early.
        While comport.Port.BytesToRead = 0
            If Now.Subtract(start_timer).TotalMilliseconds >= 500 Then
                comport.EnableEventReceived = True
                Return False
            End If
        End While

        str_present = comport.Port.ReadByte()

        ' разрешаем обратные вызовы приложения при получении данных 
        comport.EnableEventReceived = True

        MessageBox.Show(str_present.ToString("X"))

        If str_present = comand(0) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Sends one byte as eight UART bytes at 115200, least significant bit first, &amp;HFF for a 1
    ''' and &amp;H00 for a 0, so &amp;H44 becomes 00 00 FF 00 00 00 FF 00. It then waits 10 ms and
    ''' discards whatever came back, so those echoes are not taken as data by the next read.
    ''' </summary>
    Private Sub Wire1_Byte_Write(ByVal value As Byte)
        'Один бит записываеться за 8 байт.
        Dim str(7) As Byte
        Dim byte_to As Byte = &H0

        For k As Integer = 0 To 7
            byte_to = CByte(1 << k)
            If (value And byte_to) = byte_to Then
                str(k) = &HFF
            Else
                str(k) = &H0
            End If
        Next k
        comport.Port.BaudRate = 115200

        comport.EnableEventReceived = False

        If comport.Port.BytesToRead <> 0 Then
            While (comport.Port.BytesToRead > 0)
                Dim str_cl As Integer = comport.Port.ReadChar()
            End While
        End If

        ' передача даных в последовательный порт
        comport.Port.Write(str, 0, str.Length)

        While (comport.Port.BytesToWrite > 0)
        End While
        System.Threading.Thread.Sleep(10)
        If comport.Port.BytesToRead <> 0 Then
            While (comport.Port.BytesToRead > 0)
                Dim str_cl As Integer = comport.Port.ReadChar()
            End While
        End If
        comport.EnableEventReceived = True
    End Sub

    ''' <summary>
    ''' Reads one byte by sending eight &amp;HFF slots at 115200 and waiting up to 1000 ms for eight
    ''' bytes back. Each echo equal to &amp;HFF sets the matching bit, least significant first, so
    ''' echoes FF 00 FF FF 00 00 00 00 give &amp;H0D. On timeout it returns 0 with events
    ''' re-enabled.
    ''' </summary>
    Private Function Wire1_Byte_Read() As Byte
        Dim re As Byte = 0
        Dim a As Integer
        Dim str() As Byte = {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF}

        comport.Port.BaudRate = 115200

        ' очистка приемного буфера порта
        comport.EnableEventReceived = False


        If comport.Port.BytesToRead <> 0 Then
            While (comport.Port.BytesToRead > 0)
                Dim str_cl As Integer = comport.Port.ReadChar()
            End While
        End If

        ' передача даных в последовательный порт
        comport.Port.Write(str, 0, str.Length)

        While (comport.Port.BytesToWrite > 0)
        End While
        Dim start_timer As DateTime = Now
        While comport.Port.BytesToRead < 8
            If Now.Subtract(start_timer).TotalMilliseconds >= 1000 Then
                comport.EnableEventReceived = True
                Return 0
            End If
        End While

        For k As Integer = 0 To 7
            a = comport.Port.ReadByte()
            If a = &HFF Then
                re += CByte(1 << k)
            Else

            End If
        Next k
        ' разрешаем обратные вызовы приложения при получении данных
        comport.EnableEventReceived = True
        Return re
    End Function

    ''' <summary>
    ''' ReDim sizes rec to response_len, leaving it empty for 0; then comes a reset and each command
    ''' byte is written. With response_len above zero the bytes are read and the last must equal
    ''' CRC8 of those before it. With no response it returns True at once, or with Wait_1 polls
    ''' Wire1_Bit_Read until it yields 1 or TimeOut_Wait_1 ms pass. A failed reset returns False
    ''' before anything is written.
    ''' </summary>
    Private Function SendRec_Wire1(ByVal comands() As Byte, ByVal response_len As Integer, ByRef rec() As Byte, Optional ByVal Wait_1 As Boolean = False, Optional ByVal TimeOut_Wait_1 As Integer = 1000) As Boolean
        'anwer_send=0 - без ответа, каждый бит равен 1 за 8 цыклов
        'anwer_send=1....n - ответ n-байт.
        ReDim rec(response_len - 1)
        If Wire1_Device_Reset() Then
            For Each Comand As Byte In comands
                Wire1_Byte_Write(Comand)
            Next
            If response_len > 0 Then
                'Ответ
                For k As Integer = 0 To response_len - 1
                    rec(k) = Wire1_Byte_Read()
                Next
                'Проверка контрольной сумы.
                Dim crc_c As Byte
                crc_c = CalculateCRC8(rec, response_len - 1)
                If crc_c = rec(response_len - 1) Then
                    Return True
                Else
                    Return False
                End If
            Else
                If Wait_1 Then
                    Dim start_timer As DateTime = Now
                    Dim answer_send As Byte
                    While Now.Subtract(start_timer).TotalMilliseconds < TimeOut_Wait_1
                        answer_send = Wire1_Bit_Read()
                        If answer_send = 1 Then
                            Return True
                        End If
                    End While
                    Return False
                Else
                    Return True
                End If
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' One read slot: a single &amp;HFF is written at 115200 and the echo is read within 100 ms. An
    ''' echo of &amp;HFF returns 1, any other byte 0 and a timeout 2; SendRec_Wire1 keeps polling on
    ''' both 0 and 2.
    ''' </summary>
    Private Function Wire1_Bit_Read() As Byte
        Dim re As Byte = 0
        Dim a As Integer
        Dim str() As Byte = {&HFF}

        comport.Port.BaudRate = 115200

        ' очистка приемного буфера порта
        comport.EnableEventReceived = False

        If comport.Port.BytesToRead <> 0 Then
            While (comport.Port.BytesToRead > 0)
                Dim str_cl As Integer = comport.Port.ReadChar()
            End While
        End If

        ' передача даных в последовательный порт
        comport.Port.Write(str, 0, str.Length)

        While (comport.Port.BytesToWrite > 0)
        End While
        Dim start_timer As DateTime = Now


        While comport.Port.BytesToRead < str.Length
            If Now.Subtract(start_timer).TotalMilliseconds >= 100 Then
                comport.EnableEventReceived = True
                Return 2
            End If
        End While

        a = comport.Port.ReadByte()

        ' разрешаем обратные вызовы приложения при получении данных 
        comport.EnableEventReceived = True

        If a = &HFF Then
            Return 1
        Else
            Return 0
        End If

    End Function

#End Region

    ''' <summary>
    ''' Received data is delivered as raw bytes unless chASC is checked.
    ''' </summary>
    Private Sub chASC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chASC.Click
        comport.RecAsByte = Not chASC.Checked
    End Sub

    Private Sub chkBin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBin.CheckedChanged

    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub

    ''' <summary>
    ''' When the port is open it waits for pending output, writes a fixed text ending in
    ''' Chr(&amp;H1A) one character at a time with a sleep of NumericUpDown1.Value ms after each,
    ''' then waits until all of it has left.
    ''' </summary>
    Private Sub btnCTRL_z_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCTRL_z.Click
        If comport.Port.IsOpen Then
            ' Ожидание исходящих сообщений
            While (comport.Port.BytesToWrite > 0)
            End While

            Dim textsend As String = "GET /http://index.php?id=7 HTTP/1.1" + vbCrLf + "Host: http://www.device-vendor.example" + vbCrLf + vbCrLf + Chr(&H1A)

            Dim a As String
            For Each ch As Char In textsend
                a = ch
                comport.Port.Write(a)
                Debug.Print("{0} {1}", ch, Asc(ch))

                System.Threading.Thread.Sleep(NumericUpDown1.Value)
            Next

            While (comport.Port.BytesToWrite > 0)
            End While

        End If
    End Sub

#Region "Клик в окно"
    Private Sub RichTextBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RichTextBox1.KeyPress
        CharSend(e.KeyChar)
    End Sub
    ''' <summary>
    ''' Sends each key typed into RichTextBox1 straight to the open port; after a CR, an LF follows
    ''' when LF is checked, after the NumericUpDown1 delay. The waits on BytesToWrite before and
    ''' after mean each key is written only once the previous output has left the buffer.
    ''' </summary>
    Private Sub CharSend(ByVal ch As Char)

        Dim _dataout As String = ch

        If comport.Port.IsOpen Then
            ' Ожидание исходящих сообщений
            While (comport.Port.BytesToWrite > 0)
            End While

            comport.Port.Write(_dataout)
            Debug.Print("{0} {1}", ch, Asc(ch))

            If ch = vbCr Then
                If LF.Checked Then
                    System.Threading.Thread.Sleep(NumericUpDown1.Value)
                    ch = vbLf
                    _dataout = ch
                    comport.Port.Write(_dataout)
                    Debug.Print("{0} {1}", ch, Asc(ch))
                End If
            End If

            While (comport.Port.BytesToWrite > 0)
            End While

        End If

    End Sub

#End Region

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub

    ''' <summary>
    ''' Changes reach the port at once; btnOpen_Click still sets DtrEnable and RtsEnable to True on
    ''' every open, whatever these boxes show.
    ''' </summary>
    Private Sub DTR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DTR.CheckedChanged
        If comport IsNot Nothing Then
            comport.Port.DtrEnable = DTR.Checked
        End If
    End Sub

    Private Sub RTS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RTS.CheckedChanged
        If comport IsNot Nothing Then
            comport.Port.RtsEnable = RTS.Checked
        End If
    End Sub

    Private Sub chOnlyLog_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chOnlyLog.CheckedChanged

    End Sub

    Private Sub chOnlyLog_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chOnlyLog.ClientSizeChanged

    End Sub

    ''' <summary>
    ''' btnCikl.Tag holds whether the cycle is running. Starting sets Timer1 to nudTimeCikl
    ''' milliseconds, which then repeats btnSend_Click, and opens a frmValue on the same comport.
    ''' Stopping disables the timer and closes and disposes that window if its handle exists.
    ''' Nothing happens while the port is closed.
    ''' </summary>
    Private Sub btnCikl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCikl.Click
        If comport.Port.IsOpen Then
            If Not CType(btnCikl.Tag, Boolean) Then
                With btnCikl
                    .Tag = True
                    .Text = "Завершить цикл"
                    .BackColor = Color.Red
                End With
                Timer1.Interval = nudTimeCikl.Value
                Timer1.Enabled = True

                fval = New frmValue(comport)
                fval.Show()

            Else
                With btnCikl
                    .Tag = False
                    .Text = "Начать цикл"
                    .BackColor = SystemColors.Control
                End With
                Timer1.Enabled = False

                ' Закрытие formValue
                If fval IsNot Nothing Then
                    If fval.IsHandleCreated Then
                        fval.Close()
                        fval.Dispose()
                        fval = Nothing
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Each tick resends using whatever mode and options are set at that moment.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        btnSend_Click(Nothing, Nothing)
    End Sub
End Class
