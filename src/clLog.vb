Imports System.Windows.Forms
Imports System.IO
Public Class clLog
    Implements IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls
    Private mFileName As String = "rw.log"
    Private mPath As String = My.Application.Info.DirectoryPath & "\"

    Dim mSW As StreamWriter

    ''' <summary>
    ''' File.Create makes or empties the file before the appending writer opens it with code page
    ''' 1251.
    ''' </summary>
    Public Sub CreatNewLog()
        CloseLog()
        mFileName = String.Format("rw{0:yyyyMMdd_HHmmss}.log", Now)
        File.Create(mPath & mFileName).Close()
        mSW = New StreamWriter(mPath & mFileName, True, Text.Encoding.GetEncoding(1251))

    End Sub

    Public Sub CloseLog()
        If mSW Is Nothing = False Then mSW.Close()
    End Sub

    ''' <summary>
    ''' Any failure, including no open writer, shows a message box instead of throwing.
    ''' </summary>
    Public Sub WriteLine(ByVal message As String)
        Try
            mSW.WriteLine(message)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Log", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Public Sub Write(ByVal message As String)
        Try
            mSW.Write(message)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Log", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Closing the writer is done only once and only when disposing explicitly.
        If Not Me.disposedValue Then
            If disposing Then
                Me.CloseLog()
                mSW = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
