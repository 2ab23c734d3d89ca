Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Dim view As New clPortView(New clComPort(New IO.Ports.SerialPort()))
            view.Dock = DockStyle.Fill
            Me.MainForm = New Form With {.Text = "IOSerial", .ClientSize = New Size(800, 628)}
            Me.MainForm.Controls.Add(view)
        End Sub
    End Class
End Namespace
