' Links one background operation to its optional progress form and base UI object. The worker
' reports through the Worker* methods, and FormCallStop turns a stop request into a worker stop or
' a form close depending on State. State goes from Working, set by WorkerBeginWork, through the
' Stopping states to CompleteOk or a Stopped state. Each change is shown on the progress form, or
' for a final state the matching close flag from the constructor closes the form instead.
' WorkerFinishedWork signals WaitForEnd so a caller can block until the work ends. Every
' progress-form call is skipped when no form was given.
Imports Jallevex.DataBox2.Services

''' <summary>
''' Uložení kontextu, představuje funkcionalitu pro formulář
''' </summary>
Public Class InterOpObject

    Public Property State As WorkerWorkStateEnum
    Public Property Result As Object

    Private _worker As IOperationWorker
    Private _progressForm As IOperationProgressObject
    ''' <summary>
    ''' These three flags are read in WorkerChangeState: for the matching final state, close the
    ''' form instead of showing that state.
    ''' </summary>
    Private _onStopOkCloseForm As Boolean
    Private _onStopByUserCloseForm As Boolean
    Private _onStopByExCloseForm As Boolean
    Private _usingUI As Boolean
    ''' <summary>
    ''' Highest message level accepted so far, starting at 0 and never lowered in this class; see
    ''' WorkerSetMessage.
    ''' </summary>
    Private _lvlMsg As Integer

    Private _baseUIObject As IUIObject

    Private _core As Core
    ''' <summary>
    ''' Created unsignaled and never reset in this class, so any wait that starts after
    ''' WorkerFinishedWork returns at once.
    ''' </summary>
    Private _mreEnd As Threading.ManualResetEvent

    Private _log As OperationLog
    Private _caption As String

    ''' <summary>
    ''' Zakladni constructor
    ''' </summary>
    Public Sub New( _
            core As Core, _
            baseUIObject As IUIObject, _
            progressForm As IOperationProgressObject, _
            onStopOkCloseForm As Boolean, onStopByUserCloseForm As Boolean, onStopExCloseForm As Boolean, _
            ByRef resultObject As Object)

        Me.New("", core, baseUIObject, progressForm, onStopOkCloseForm, onStopByUserCloseForm, onStopExCloseForm, resultObject)
    End Sub


    ''' <summary>
    ''' Zakladni constructor
    ''' </summary>
    Public Sub New( _
            caption As String, _
            core As Core, _
            baseUIObject As IUIObject, _
            progressForm As IOperationProgressObject, _
            onStopOkCloseForm As Boolean, onStopByUserCloseForm As Boolean, onStopExCloseForm As Boolean, _
            ByRef resultObject As Object)

        ' True when either the base UI object or the progress form is given, even if only one of
        ' them is.
        If progressForm IsNot Nothing OrElse baseUIObject IsNot Nothing Then
            _usingUI = True
        Else
            _usingUI = False
        End If

        _baseUIObject = baseUIObject
        _progressForm = progressForm
        _onStopOkCloseForm = onStopOkCloseForm
        _onStopByUserCloseForm = onStopByUserCloseForm
        _onStopByExCloseForm = onStopExCloseForm
        ' Result starts as the passed object, and this constructor never assigns the ByRef
        ' parameter.
        Me.Result = resultObject
        _core = core
        _mreEnd = New Threading.ManualResetEvent(False)

        _caption = caption
    End Sub

    Public ReadOnly Property UsingUI As Boolean
        Get
            Return _usingUI
        End Get
    End Property

    Public ReadOnly Property BaseUIObject As IUIObject
        Get
            Return _baseUIObject
        End Get
    End Property


    Public ReadOnly Property WaitForEnd As Threading.ManualResetEvent
        Get
            Return _mreEnd
        End Get
    End Property

    Public ReadOnly Property Core As Core
        Get
            Return _core
        End Get
    End Property


    ''' <summary>
    ''' Název kontextu
    ''' </summary>
    Public ReadOnly Property Caption As String
        Get
            Return _caption
        End Get
    End Property

    ''' <summary>
    ''' Instance pracovníka který se stará o provedení operace
    ''' </summary>
    Public Property Worker As IOperationWorker
        Get
            Return _worker
        End Get
        Friend Set(value As IOperationWorker)
            _worker = value
        End Set
    End Property

    ''' <summary>
    ''' Příkaz ze strany formuláře, kdy je konec práce a zobrazovací formulář by měl být uzavřen
    ''' </summary>
    Public Sub FormCallStop()
        ' Working asks the worker to stop. Finished states close the form, passing True only for
        ' CompleteOk. The two Stopping states match no case, so repeated requests during a stop do
        ' nothing.
        Select Case Me.State
            Case WorkerWorkStateEnum.Working
                If _worker IsNot Nothing Then _worker.StopByUser()
            Case WorkerWorkStateEnum.CompleteOk
                If _progressForm IsNot Nothing Then _progressForm.CloseObject(True)
            Case WorkerWorkStateEnum.StoppedByUser, WorkerWorkStateEnum.StoppedByException
                If _progressForm IsNot Nothing Then _progressForm.CloseObject(False)
        End Select
    End Sub

    ''' <summary>
    ''' Požadavek doručený Workerem na nastavení zobrazované informace
    ''' </summary>
    Public Sub WorkerSetMessage(lvlMsg As Integer, wmt As WorkerMessageTypeEnum, msg As String)
        ' Messages below the highest level seen so far are dropped, and an accepted message raises
        ' that level. For example, after a level 2 message a level 1 message is ignored, while
        ' level 2 or 3 is shown.
        If _lvlMsg > lvlMsg Then Exit Sub
        _lvlMsg = lvlMsg

        If _progressForm IsNot Nothing Then _progressForm.SendMessage(wmt, msg)
    End Sub

    ''' <summary>
    ''' Request from Worker: Task was started
    ''' </summary>
    Public Sub WorkerBeginWork()
        ' State is set directly rather than through WorkerChangeState, and the form is told
        ' Working with no message.
        Me.State = WorkerWorkStateEnum.Working
        If _progressForm IsNot Nothing Then _progressForm.ChangeActivitiesState(WorkerWorkStateEnum.Working, Nothing)
    End Sub

    ''' <summary>
    ''' Request from Worker: Task is finished
    ''' </summary>
    Public Sub WorkerFinishedWork(isOk As Boolean, msg As String, ex As Exception)
        ' A failure becomes final only when State is already StoppingByException or
        ' StoppingByUser. From any other state, such as Working, State is left unchanged and only
        ' the end event is set.
        If isOk Then
            WorkerChangeState(WorkerWorkStateEnum.CompleteOk, msg)
        Else
            Select Case Me.State
                Case WorkerWorkStateEnum.StoppingByException
                    WorkerChangeState(WorkerWorkStateEnum.StoppedByException, msg)
                Case WorkerWorkStateEnum.StoppingByUser
                    WorkerChangeState(WorkerWorkStateEnum.StoppedByUser, msg)
            End Select
        End If

        ' The event is set after the state change, so a thread woken from WaitForEnd reads the
        ' final State.
        If _mreEnd IsNot Nothing Then _mreEnd.Set()
    End Sub

    ''' <summary>
    ''' Žádost o změnu stavu od Workera, následuje to po slotu FinishedWork nebo jsou pousze funkční dále
    ''' </summary>
    Public Sub WorkerChangeState(state As WorkerWorkStateEnum, msg As String)
        ' State is stored before the form is notified. For each final state the matching close
        ' flag chooses CloseObject (True only for CompleteOk) over showing the state with its
        ' message.
        Me.State = state
        Select Case state
            Case WorkerWorkStateEnum.Working
                If _progressForm IsNot Nothing Then _progressForm.ChangeActivitiesState(state, msg)
            Case WorkerWorkStateEnum.CompleteOk
                If Me._onStopOkCloseForm Then
                    If _progressForm IsNot Nothing Then _progressForm.CloseObject(True)

                Else
                    If _progressForm IsNot Nothing Then _progressForm.ChangeActivitiesState(state, msg)
                End If
            Case WorkerWorkStateEnum.StoppedByUser
                If Me._onStopByUserCloseForm Then
                    If _progressForm IsNot Nothing Then _progressForm.CloseObject(False)

                Else
                    If _progressForm IsNot Nothing Then _progressForm.ChangeActivitiesState(state, msg)
                End If
            Case WorkerWorkStateEnum.StoppedByException
                If Me._onStopByExCloseForm Then
                    If _progressForm IsNot Nothing Then _progressForm.CloseObject(False)

                Else
                    If _progressForm IsNot Nothing Then _progressForm.ChangeActivitiesState(state, msg)
                End If
            Case WorkerWorkStateEnum.StoppingByUser, WorkerWorkStateEnum.StoppingByException
                If _progressForm IsNot Nothing Then _progressForm.ChangeActivitiesState(state, msg)
        End Select
    End Sub

    Public Property Log As OperationLog
        Get
            Return _log
        End Get
        Set(value As OperationLog)
            _log = value
        End Set
    End Property

End Class
