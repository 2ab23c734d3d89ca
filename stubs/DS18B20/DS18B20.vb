' Stand-in for a DS18B20 thermometer on a UART 1-Wire adapter, the device that clPortView.Button3
' reads. socat runs it on the pty (EXEC:), and it talks over standard input and output: a lone 0xF0
' is a reset, answered with a presence byte; every other byte is one bit slot (0xFF a 1, else a 0,
' low bit first), echoed while the master writes the ROM command and the function. After 0x44
' (convert) read slots answer 1; after 0xBE the next 72 read slots answer the scratchpad.
' Usage: mono DS18B20.exe CELSIUS   (for example 25.0625 or -10.125)
Module DS18B20

    Sub Main(ByVal args() As String)
        Dim raw As Short = CShort(Math.Round(Double.Parse(args(0), Globalization.CultureInfo.InvariantCulture) * 16))
        Dim scratchpad() As Byte = {CByte(raw And &HFF), CByte((raw >> 8) And &HFF), &H4B, &H46, &H7F, &HFF, &HC, &H10, 0}
        scratchpad(8) = Crc8(scratchpad, 8)

        Dim input As IO.Stream = Console.OpenStandardInput()
        Dim output As IO.Stream = Console.OpenStandardOutput()
        Dim commands As Integer = 0, bits As Integer = 0, value As Integer = 0
        Dim converting As Boolean = False
        Dim readBit As Integer = 72
        Do
            Dim slot As Integer = input.ReadByte()
            If slot < 0 Then Exit Do
            Dim answer As Integer = slot
            If slot = &HF0 Then
                answer = &HE0
                commands = 0 : bits = 0 : value = 0 : converting = False : readBit = 72
            ElseIf readBit < 72 Then
                If (scratchpad(readBit \ 8) >> (readBit Mod 8) And 1) = 0 Then answer = 0
                readBit += 1
            ElseIf Not converting Then
                If slot = &HFF Then value = value Or (1 << bits)
                bits += 1
                If bits = 8 Then
                    commands += 1
                    If commands = 2 Then converting = (value = &H44) : If value = &HBE Then readBit = 0
                    bits = 0 : value = 0
                End If
            End If
            output.WriteByte(CByte(answer))
            output.Flush()
        Loop
    End Sub

    ''' <summary>Dallas/Maxim CRC8 (reflected polynomial 0x8C) of the first len bytes.</summary>
    Function Crc8(ByVal data() As Byte, ByVal len As Integer) As Byte
        Dim crc As Integer = 0
        For i As Integer = 0 To len - 1
            Dim b As Integer = data(i)
            For k As Integer = 0 To 7
                Dim mix As Integer = (crc Xor b) And 1
                crc >>= 1
                If mix = 1 Then crc = crc Xor &H8C
                b >>= 1
            Next
        Next
        Return CByte(crc)
    End Function
End Module
