' Wraps a serial port in a panel control and provides three request/response exchanges plus an
' event-driven receive path. Text exchanges can append a two-hex-digit additive checksum and a
' carriage return. They then poll the port until a CR-terminated reply containing one of the
' expected substrings arrives or the timeout lapses, retrying up to Count times. The byte exchange
' appends a Modbus CRC-16 and waits for a frame whose length matches its third byte.
' EnableEventReceived is shared state: Write sets it so the DataReceived handler delivers input as
' events, while each SendRec clears it so the handler leaves polled replies alone.
Imports System.IO.Ports
Imports System.Threading

Public Class clComPort
    Inherits System.Windows.Forms.Panel


    Public log As clLog
    Public WithEvents Port As SerialPort
    ''' <summary>
    ''' Selects the DataReceived branch: raw bytes raised one by one when True, otherwise decoded
    ''' text assembled into commands.
    ''' </summary>
    Private bRecAsByte As Boolean = False

    Public Property RecAsByte() As Boolean
        Get
            Return bRecAsByte
        End Get
        Set(ByVal value As Boolean)
            bRecAsByte = value
        End Set
    End Property

    ''' <summary>
    ''' The last two characters are read as hex and compared with the low byte of the sum of the
    ''' character codes before them. For "AB83", 65+66=131=&amp;H83, so it passes. A non-hex tail
    ''' throws inside the Try and yields False. On a match with RemoveCS, the ByRef string loses its
    ''' checksum.
    ''' </summary>
    Public Function CheckCRC(ByRef val As String, Optional RemoveCS As Boolean = False) As Boolean
        Dim crc As Boolean = False
        Try
            If val.Length > 2 Then
                Dim summ As Integer = 0
                Dim ccrc As Integer
                ccrc = Convert.ToInt32(val.Substring(val.Length - 2), 16)
                ' Runs up to Length-3, so the two checksum characters are excluded from the sum.
                For index As Integer = 0 To val.Length - 3
                    summ += Asc(val.Substring(index, 1))
                Next
                If (summ And 255) = ccrc Then
                    crc = True
                    If RemoveCS Then
                        val = val.Remove(val.Length - 2, 2)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Return crc
    End Function
    ''' <summary>
    ''' Uses the same sum and mask as CheckCRC, so its output passes CheckCRC: "AB" becomes "AB83".
    ''' </summary>
    Private Function AddCRC(ByVal val As String) As String
        Dim summ As Long = 0
        For Each Data As Char In val
            summ += Asc(Data)
        Next
        summ = summ And 255
        Return val & dtohc(summ)

    End Function
    ''' <summary>
    ''' Masks to the low byte and pads to two uppercase digits, e.g. 10 gives "0A", so the checksum
    ''' is always two characters wide.
    ''' </summary>
    Public Function dtohc(ByVal val As Integer)
        val = val And &HFF
        If val < 16 Then Return "0" & val.ToString("X") Else Return val.ToString("X")
    End Function
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Takes an existing port and creates the log that Write and SendRec write to.
    ''' </summary>
    Public Sub New(ByVal _SerialPort As SerialPort)
        Port = _SerialPort
        log = New clLog()
    End Sub

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    Public EnableEventReceived As Boolean = False
    ''' <summary>
    ''' Sends without waiting for a reply and enables DataReceived so the answer arrives through
    ''' events. It does nothing when the port is missing or closed.
    ''' </summary>
    Public Sub Write(ByVal send As String, ByVal CheckSum As Boolean, ByVal SendVbCR As Boolean)
        EnableEventReceived = True
        If Port Is Nothing = False AndAlso Port.IsOpen Then
            log.WriteLine("->" & vbTab & send)
            log.WriteLine("<-" & vbTab)
            Port.Encoding = System.Text.Encoding.GetEncoding(1251)
            ' Pending input is dropped so the handler only sees data that follows this request.
            Port.DiscardOutBuffer()
            Port.DiscardInBuffer()
            If CheckSum Then send = AddCRC(send)
            If SendVbCR Then send = send & ControlChars.Cr
            Port.Write(send)
            ' Busy-waits until the driver has sent every byte.
            Do While Port.BytesToWrite > 0
            Loop
        Else
        End If
    End Sub
    ''' <summary>
    ''' TimeOut is ByRef: on success it is overwritten with the milliseconds the reply took. Each
    ''' attempt clears Rec and restarts the clock. Count is the number of attempts, and zero or less
    ''' sends nothing.
    ''' </summary>
    Public Function SendRec(ByRef Rec As String, ByVal Send As String, ByRef TimeOut As Integer, ByVal CheckSum As Boolean, ByVal Count As Integer, ByVal SendVbCR As Boolean, ByVal ParamArray Contain() As String) As Boolean
        EnableEventReceived = False
        If Port Is Nothing = False AndAlso Port.IsOpen Then
            Dim ICount As Integer = Count
            Dim DT As DateTime = Now
            If CheckSum Then Send = AddCRC(Send)
            Port.Encoding = System.Text.Encoding.GetEncoding(1251)
            Do While ICount > 0
                If Port.IsOpen Then
                    log.WriteLine("->" & vbTab & Send & vbTab & ICount)
                    log.WriteLine("<-" & vbTab)
                    Port.DiscardOutBuffer()
                    Port.DiscardInBuffer()
                    ' Send keeps its value across attempts, so the CR is added only on the first
                    ' pass to avoid stacking one per retry.
                    If SendVbCR And ICount = Count Then Send = Send & ControlChars.Cr
                    Port.Write(Send)
                    Do While Port.BytesToWrite > 0
                    Loop
                    DT = Now
                    Rec = ""
                    ' Polls character by character; the CR ends a line and is not stored in Rec.
                    Do While Now.Subtract(DT).TotalMilliseconds < TimeOut
                        If Port.BytesToRead > 0 Then
                            Dim c As Integer = Port.ReadChar
                            Dim cc As Char = ChrW(c)
                            log.Write(cc)
                            If cc = ControlChars.Cr Then
                                ' Rec is not cleared after a line that matches nothing, so later
                                ' characters extend it and the next CR tests the combined text.
                                If Rec.Length > 2 Then
                                    If CheckSum Then
                                        If CheckCRC(Rec) Then
                                            For Each str As String In Contain
                                                If Rec.Contains(str) Then
                                                    TimeOut = Now.Subtract(DT).TotalMilliseconds
                                                    Return True
                                                End If
                                            Next
                                        End If
                                    Else
                                        For Each str As String In Contain
                                            If Rec.Contains(str) Then
                                                TimeOut = Now.Subtract(DT).TotalMilliseconds
                                                Return True
                                            End If
                                        Next
                                        ' Without a checksum, a line holding an error answer
                                        ' leaves the read loop early and moves on to the next
                                        ' attempt. The checksum branch does not test these.
                                        For Each str As String In ErrorAnswers
                                            If Rec.Contains(str) Then Exit Do
                                        Next
                                    End If
                                Else
                                    log.WriteLine("error rec")
                                    Debug.Print("else")
                                End If
                            Else
                                Rec = Rec & cc
                            End If
                        End If
                    Loop
                End If
                ICount -= 1
                Debug.Print(ICount)
            Loop
            Return False
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' New String(5) has six elements, indexes 0 to 5.
    ''' </summary>
    Private ErrorAnswers() As String = New String(5) {"RING", "NO CARRIER", "ERROR", "NO DIALTONE", "BUSY", "NO ANSWER"}
    ''' <summary>
    ''' Like the earlier text overload, but RemoveCS strips a verified checksum from Rec, and
    ''' PreviusDelay is a pause in ms before every write. It leaves TimeOut unchanged, keeps the
    ''' port's current encoding, and logs one summary line per attempt.
    ''' </summary>
    Public Function SendRec(ByRef Rec As String, ByVal Send As String, ByRef TimeOut As Integer, ByVal CheckSum As Boolean, ByVal Count As Integer, ByVal SendVbCR As Boolean, ByVal RemoveCS As Boolean, ByVal PreviusDelay As Integer, ByVal ParamArray Contain() As String) As Boolean
        EnableEventReceived = False
        If Port Is Nothing = False AndAlso Port.IsOpen Then
            Dim ICount As Integer = Count
            Dim DT As DateTime = Now
            If CheckSum Then Send = AddCRC(Send)
            Do While ICount > 0
                If Port.IsOpen Then
                    Port.DiscardOutBuffer()
                    Port.DiscardInBuffer()
                    If SendVbCR And ICount = Count Then Send = Send & ControlChars.Cr
                    Threading.Thread.Sleep(PreviusDelay)
                    Port.Write(Send)
                    Do While Port.BytesToWrite > 0
                    Loop
                    DT = Now
                    Rec = ""
                    Do While Now.Subtract(DT).TotalMilliseconds < TimeOut
                        If Port.BytesToRead > 0 Then
                            Dim c As Integer = Port.ReadChar
                            Dim cc As Char = ChrW(c)
                            If cc = ControlChars.Cr Then
                                If Rec.Length > 2 Then
                                    If CheckSum Then
                                        If CheckCRC(Rec, RemoveCS) Then
                                            For Each str As String In Contain
                                                If Rec.Contains(str) Then Return True
                                            Next
                                        End If
                                    Else
                                        For Each str As String In Contain
                                            If Rec.Contains(str) Then Return True
                                        Next
                                        For Each str As String In ErrorAnswers
                                            If Rec.Contains(str) Then Exit Do
                                        Next
                                    End If
                                Else
                                    Debug.Write("else")
                                End If
                            Else
                                Rec = Rec & cc
                            End If
                        End If
                    Loop
                End If
                Debug.WriteLine(" send-" & Send & "rec-" & Rec & " TimeOut - " & Now.Subtract(DT).TotalMilliseconds.ToString & ControlChars.NewLine)
                log.WriteLine("-> " & ICount & vbTab & Send & vbTab & "<-" & vbTab & Rec)
                ICount -= 1
            Loop
            Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Modbus CRC-16: start at &amp;HFFFF, then for each byte shift right eight times, XORing
    ''' &amp;HA001 whenever the dropped bit was 1. Only right shifts and 16-bit XORs occur, so the
    ''' result stays within 16 bits.
    ''' </summary>
    Public Function crc16(ByVal modbusframe() As Byte) As Integer
        Dim i, j As Integer
        crc16 = &HFFFF
        For j = 0 To modbusframe.GetUpperBound(0)
            crc16 = (crc16 Xor (modbusframe(j)))
            For i = 0 To 7
                If Not (crc16 And &H1) = 0 Then
                    crc16 = (crc16 >> 1) Xor &HA001
                Else
                    crc16 = (crc16 >> 1)
                End If
            Next
        Next j
    End Function
    ''' <summary>
    ''' Computes the CRC over all but the last two bytes and compares it with those two bytes read
    ''' as a little-endian Int16. Masking both with &amp;HFFFF removes the sign that ToInt16 can
    ''' give.
    ''' </summary>
    Public Function check_crc16(ByVal modbusframe() As Byte) As Boolean
        Dim val2(modbusframe.GetUpperBound(0) - 2) As Byte
        Array.Copy(modbusframe, val2, val2.Length)
        Dim crcMF As Integer = &HFFFF And crc16(val2)
        Dim crc As Integer = &HFFFF And BitConverter.ToInt16(modbusframe, modbusframe.GetUpperBound(0) - 1)
        If crcMF = crc Then Return True Else Return False
    End Function
    ''' <summary>
    ''' The CRC is appended once before the retry loop, so every attempt resends the same framed
    ''' bytes. Send is ByVal, so the ReDim affects only this method's copy of the reference.
    ''' </summary>
    Public Function SendRec(ByRef Rec() As Byte, ByVal Send() As Byte, ByRef TimeOut As Integer, ByVal Count As Integer, ByVal PreviusDelay As Integer) As Boolean
        EnableEventReceived = False
        Dim rarray As New ArrayList
        If Port Is Nothing = False AndAlso Port.IsOpen Then
            Dim ICount As Integer = Count
            Dim DT As DateTime = Now

            Dim a_crc() As Byte = BitConverter.GetBytes(crc16(Send))

            ReDim Preserve Send(Send.GetUpperBound(0) + 2)
            ' BitConverter puts the low byte first on little-endian hosts, matching the order
            ' check_crc16 reads.
            Send(Send.GetUpperBound(0) - 1) = a_crc(0)
            Send(Send.GetUpperBound(0)) = a_crc(1)

            Do While ICount > 0
                If Port.IsOpen Then
                    Port.DiscardOutBuffer()
                    Port.DiscardInBuffer()
                    Threading.Thread.Sleep(PreviusDelay)
                    Port.Write(Send, 0, Send.Length)
                    Do While Port.BytesToWrite > 0
                    Loop
                    DT = Now
                    rarray.Clear()
                    Do While Now.Subtract(DT).TotalMilliseconds < TimeOut
                        If Port.BytesToRead > 0 Then
                            Dim b As Byte = Port.ReadByte
                            rarray.Add(b)
                            If rarray.Count > 3 Then
                                ' A reply is address, function, byte count, data and two CRC
                                ' bytes, so its length is byte count + 5. A count of 4 ends the
                                ' frame at 9 bytes. The first frame of that length is returned
                                ' with its CRC result, and there is no retry on a bad CRC.
                                If rarray.Count = rarray(2) + 5 Then
                                    Rec = rarray.ToArray(GetType(Byte))
                                    Return check_crc16(Rec)
                                End If
                            End If
                        End If
                    Loop
                End If
                ICount -= 1
            Loop
            Return False
        Else
            Return False
        End If
    End Function

    Public Event ReceiveChar(ByVal value As Char)
    Public Event ReceiveByte(ByVal value As Byte)
    ''' <summary>
    ''' Carries a partial command across DataReceived calls until a CR arrives.
    ''' </summary>
    Private sCommand As String = Nothing

    ''' <summary>
    ''' SerialPort raises this on a worker thread, so subscribers must marshal to the UI themselves.
    ''' Returning while EnableEventReceived is False keeps it from consuming bytes a SendRec loop is
    ''' polling for.
    ''' </summary>
    Public Sub Port_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles Port.DataReceived
        If EnableEventReceived = False Then Exit Sub
        If bRecAsByte = False Then
            Dim i As Integer
            Dim b(0) As Byte
            Dim mEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1251)
            Dim sD As String
            Dim mC As Char
            If e.EventType = SerialData.Chars Then
                Try
                    If CType(sender, SerialPort).BytesToRead > 0 Then
                        ' Sizes the buffer to the bytes waiting and reads them all at once.
                        ReDim b(CType(sender, SerialPort).BytesToRead - 1)
                        i = CType(sender, SerialPort).Read(b, 0, b.Length)
                    End If
                Catch
                    Debug.Print("-1")
                End Try
                ' Only the bytes read are taken: none when nothing was waiting or the read failed.
                ReDim Preserve b(i - 1)
                For i = 0 To b.Length - 1
                    ' Code page 1251 is single-byte, so each byte decodes to exactly one
                    ' character.
                    mC = mEnc.GetString(b, i, 1)
                    sD = mC
                    If sD = ControlChars.Cr Then ReceiveStr(sCommand) : sCommand = Nothing Else sCommand &= sD
                    If (EnableEventReceived = True) Then RaiseEvent ReceiveChar(mC)
                Next
            End If
        Else
            ' Raises ReceiveByte once per byte read, in arrival order.
            Dim b As Byte
            Dim bs(2) As Byte
            Port.Encoding = System.Text.Encoding.ASCII
            Dim i As Integer
            Try
                If CType(sender, SerialPort).BytesToRead > 0 Then
                    ReDim bs(CType(sender, SerialPort).BytesToRead - 1)
                    i = CType(sender, SerialPort).Read(bs, 0, bs.Length)
                End If
            Catch
                Debug.Print("-1")
            End Try
            ReDim Preserve bs(i - 1)
            For Each b In bs
                RaiseEvent ReceiveByte(b)
            Next
        End If

    End Sub
    Public Event ReceiveComand(ByVal value As String)
    ''' <summary>
    ''' Raises only commands whose trailing checksum verifies, with the checksum still attached. A
    ''' CR with no preceding text passes Nothing, which fails inside CheckCRC's Try and is dropped.
    ''' </summary>
    Private Sub ReceiveStr(ByRef Cmd As String)
        If CheckCRC(Cmd) Then
            RaiseEvent ReceiveComand(Cmd)
        Else
        End If
    End Sub
End Class
