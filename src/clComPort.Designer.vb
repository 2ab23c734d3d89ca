Partial Class clComPort
    Inherits System.Windows.Forms.Panel

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then If Not (components Is Nothing) Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Component designer makes modifications using this procedure.
    'Do not modify it using the code editor!
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'clComPort
        '
        Me.ResumeLayout(False)

    End Sub
End Class
