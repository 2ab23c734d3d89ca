' Stand-in for SerialPort.DataReceived, which Mono declares but never raises on Linux. Compiled only
' where $(OS) is not Windows_NT (src/IOSerial.vbproj). A background thread, started by a field
' initializer so that every constructor gets it, raises the event as the framework does whenever the
' open Port has bytes to read, so Port_DataReceived runs as on Windows.
Partial Class clComPort

    Private DataReceivedPump As Threading.Thread = StartDataReceivedPump()

    Private Function StartDataReceivedPump() As Threading.Thread
        Dim pump As New Threading.Thread(AddressOf RaiseDataReceived) With {.IsBackground = True}
        pump.Start()
        Return pump
    End Function

    Private Sub RaiseDataReceived()
        Const NonPublic As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim args As Type = GetType(IO.Ports.SerialDataReceivedEventArgs)
        Dim onDataReceived As Reflection.MethodInfo = GetType(IO.Ports.SerialPort).GetMethod("OnDataReceived", NonPublic, Nothing, New Type() {args}, Nothing)
        Dim chars As Object = Activator.CreateInstance(args, NonPublic, Nothing, New Object() {IO.Ports.SerialData.Chars}, Nothing)
        Do
            Try
                If Port IsNot Nothing AndAlso Port.IsOpen AndAlso Port.BytesToRead > 0 Then onDataReceived.Invoke(Port, New Object() {chars})
            Catch ex As Exception
            End Try
            Threading.Thread.Sleep(1)
        Loop
    End Sub
End Class
