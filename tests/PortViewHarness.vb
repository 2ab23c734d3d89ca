''' <summary>
''' A clPortView on a shown form, joined to a clComPort on a SerialPort as MyApplication joins it,
''' driven through its own controls. Message boxes that the view opens are closed here and their
''' texts kept in Boxes.
''' </summary>
Public NotInheritable Class PortViewHarness
    Implements IDisposable

    Public Const Loopback As String = "/dev/ttyUSB9"
    Public Const NonPublic As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
    Public ReadOnly Form As New Form With {.ClientSize = New Drawing.Size(800, 628)}
    Public ReadOnly ComPort As New clComPort(New IO.Ports.SerialPort())
    Public ReadOnly View As New clPortView(ComPort) With {.Dock = DockStyle.Fill}
    Public ReadOnly Boxes As New List(Of String)
    Private ReadOnly BoxCloser As New Timer With {.Interval = 50}

    Public Sub New()
        Form.Controls.Add(View)
        Form.Show()
        AddHandler BoxCloser.Tick, AddressOf CloseMessageBoxes
        BoxCloser.Start()
    End Sub

    Public Function Find(Of T As Control)(ByVal name As String) As T
        Return CType(View.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Raises the control's Click as a mouse click does, hidden controls included.</summary>
    Public Sub Click(ByVal name As String)
        GetType(Control).GetMethod("OnClick", NonPublic).Invoke(Find(Of Control)(name), New Object() {EventArgs.Empty})
    End Sub

    Public Sub Open(ByVal portName As String)
        Find(Of ComboBox)("Port").SelectedItem = portName
        Click("btnOpen")
    End Sub

    Public ReadOnly Property Output As String
        Get
            Return Find(Of RichTextBox)("RichTextBox1").Text
        End Get
    End Property

    ''' <summary>Pumps the window's messages until the condition holds; False after ms.</summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 3000) As Boolean
        Dim start As DateTime = Now
        Do Until condition()
            If Now.Subtract(start).TotalMilliseconds > ms Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Public Sub AssertOutput(ByVal expected As String)
        WaitFor(Function() Output = expected)
        Assert.Equal(expected, Output)
    End Sub

    ''' <summary>The log file that clLog made; LogText reads it after Close has flushed it.</summary>
    Public Function LogFile() As String
        Dim field As Func(Of String, String) = Function(name) CStr(GetType(clLog).GetField(name, NonPublic).GetValue(ComPort.log))
        Return field("mPath").Replace("\", "/") & field("mFileName")
    End Function

    Public Function LogText() As String
        Return IO.File.ReadAllText(LogFile(), Text.Encoding.GetEncoding(1251))
    End Function

    Private Sub CloseMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Boxes.Add(CStr(box.GetType().GetField("msgbox_text", NonPublic).GetValue(box)))
            box.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If ComPort.Port.IsOpen Then
            Click("btnClose")
            WaitFor(Function() Not ComPort.Port.IsOpen)
        End If
        BoxCloser.Dispose()
        Form.Dispose()
    End Sub
End Class
