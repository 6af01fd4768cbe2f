Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Under Xvfb a message box waits for a click. This watcher closes each one the code opens and
''' keeps its caption, so a test can tell which error path ran.
''' </summary>
Public Module Dialogs
    Private ReadOnly _Captions As New List(Of String)
    Private _Watcher As Thread

    Public Sub Watch()
        If _Watcher IsNot Nothing Then Return
        _Watcher = New Thread(AddressOf CloseLoop) With {.IsBackground = True}
        _Watcher.Start()
    End Sub

    ''' <summary>The captions of the message boxes closed since the last call.</summary>
    Public Function Shown() As List(Of String)
        SyncLock _Captions
            Dim result As New List(Of String)(_Captions)
            _Captions.Clear()
            Return result
        End SyncLock
    End Function

    Private Sub CloseLoop()
        Do
            Thread.Sleep(50)
            Try
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If f.GetType().Name = "MessageBoxForm" AndAlso f.IsHandleCreated AndAlso f.Visible Then
                        SyncLock _Captions
                            _Captions.Add(f.Text)
                        End SyncLock
                        f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                        Thread.Sleep(200)
                    End If
                Next
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Sub
End Module
