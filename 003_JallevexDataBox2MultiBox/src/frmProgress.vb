''' <summary>
''' Progress window of one operation. The workers call it from their own threads, so each call is
''' handed to the window's thread; the Stop/Close button goes to InterOpObject.FormCallStop.
''' </summary>
Public Class frmProgress
    Implements IOperationProgressObject

    Private _interOp As InterOpObject
    Private _ended As Boolean
    Friend StopPressed As Boolean

    Public Sub Init(interOp As InterOpObject) Implements IOperationProgressObject.Init
        _interOp = interOp
        Text = interOp.Caption
        ' With its handle made here, calls that come before ShowDialog wait for the window's loop.
        CreateHandle()
        ' A worker may end without a final state (State still Working); then the button just closes.
        Threading.ThreadPool.RegisterWaitForSingleObject(interOp.WaitForEnd, Sub(s, t) OnUI(Sub()
                                                                                                 _ended = True
                                                                                                 btnClose.Text = "Zavřít"
                                                                                                 btnClose.Enabled = True
                                                                                             End Sub), Nothing, Threading.Timeout.Infinite, True)
    End Sub

    Private Sub OnUI(a As Action)
        If IsDisposed Then Return
        Try
            If InvokeRequired Then BeginInvoke(a) Else a()
        Catch ex As InvalidOperationException
            ' The window has been closed meanwhile.
        End Try
    End Sub

    Public Sub CloseObject(isOk As Boolean) Implements IOperationProgressObject.CloseObject
        OnUI(Sub()
                 _ended = True
                 DialogResult = If(isOk, DialogResult.OK, DialogResult.Cancel)
             End Sub)
    End Sub

    Public Sub SendMessage(dest As WorkerMessageTypeEnum, msg As String) Implements IOperationProgressObject.SendMessage
        OnUI(Sub()
                 Select Case dest
                     Case WorkerMessageTypeEnum.ProgressBarSetMaxValue : pbProgress.Maximum = CInt(msg)
                     Case WorkerMessageTypeEnum.ProgressBarAdd1ToValue : If pbProgress.Value < pbProgress.Maximum Then pbProgress.Value += 1
                     Case WorkerMessageTypeEnum.LabelInfo1Text : lblInfo1.Text = msg
                     Case WorkerMessageTypeEnum.LabelInfo2Text : lblInfo2.Text = msg
                     Case WorkerMessageTypeEnum.LabelInfo3Text : lblInfo3.Text = msg
                     Case WorkerMessageTypeEnum.LabelInfo4Text : lblInfo4.Text = msg
                 End Select
             End Sub)
    End Sub

    Public Sub ChangeActivitiesState(state As WorkerWorkStateEnum, msg As String) Implements IOperationProgressObject.ChangeActivitiesState
        OnUI(Sub()
                 Select Case state
                     Case WorkerWorkStateEnum.Working : btnClose.Text = "Zastavit"
                     Case WorkerWorkStateEnum.StoppingByUser, WorkerWorkStateEnum.StoppingByException : btnClose.Enabled = False
                     Case Else
                         btnClose.Text = "Zavřít"
                         btnClose.Enabled = True
                         If msg IsNot Nothing Then lblInfo4.Text = msg
                 End Select
             End Sub)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        If _ended Then
            Close()
        Else
            ' FormCallStop stops only a worker that is Working.
            StopPressed = _interOp.State = WorkerWorkStateEnum.Working
            _interOp.FormCallStop()
        End If
    End Sub
End Class
