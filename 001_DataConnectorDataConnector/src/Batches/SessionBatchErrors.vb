Namespace Batches
    ''' <summary>
    ''' Errors collected by a batch.
    ''' </summary>
    Public Class SessionBatchErrors
        Inherits List(Of Exception)
    End Class
End Namespace
