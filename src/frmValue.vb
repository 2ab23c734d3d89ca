Public Class frmValue
    Inherits System.Windows.Forms.Form

    Private WithEvents comport As clComPort
    Public Sub New(ByVal _comport As clComPort)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        comport = _comport
    End Sub

    Private Delegate Sub delegat_refresh(ByVal value As String)
    Public Sub uirefres(ByVal value As String)
        Try
            ' Expects ">" followed by four hex digits. ">00FF…" shows "0255", while "8000" parses
            ' as Int16 and shows "-32768". Short or empty values are swallowed.
            If value.Chars(0) = ">" And value.Length > 4 Then
                Dim sValue As String = value.Substring(1, 4)
                Dim Val As Integer = Convert.ToInt16(sValue, 16)
                Me.Label1.Text = Val.ToString("0000")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub comport_ReceiveComand(ByVal value As String) Handles comport.ReceiveComand
        ' The event arrives on the port thread. BeginInvoke moves the update to the UI thread, and
        ' the update is skipped until the window handle exists.
        If Me.IsHandleCreated Then Me.BeginInvoke(New delegat_refresh(AddressOf uirefres), New Object() {value})
    End Sub

    ' A closed window lets go of the port's event, so the port does not keep it alive.
    Private Sub frmValue_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        comport = Nothing
    End Sub
End Class
