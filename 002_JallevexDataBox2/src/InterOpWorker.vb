''' <summary>
''' Pairs an InterOpObject with the IOperationWorker used inside it. Both are fixed by the
''' constructor and exposed through read-only properties, so the pairing cannot change after
''' construction; each argument is stored as given, Nothing included.
''' </summary>
Public Class InterOpWorker

#Region "Constructor"

    Public Sub New(ByVal interOp As InterOpObject, worker As IOperationWorker)
        _interOp = interOp
        _worker = worker
    End Sub

#End Region


#Region "Properties"

    ''' <summary>
    ''' Interop objekt, ve kterém je worker používán.
    ''' </summary>
    Public ReadOnly Property InterOp As InterOpObject
        Get
            Return _interOp
        End Get
    End Property

    ''' <summary>
    ''' Konkrétní worker.
    ''' </summary>
    Public ReadOnly Property Worker As IOperationWorker
        Get
            Return _worker
        End Get
    End Property

#End Region


#Region "Data members"

    Private _interOp As InterOpObject
    Private _worker As IOperationWorker

#End Region


End Class
