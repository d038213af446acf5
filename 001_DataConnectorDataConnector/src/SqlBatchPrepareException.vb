''' <summary>
''' Exception whose message is passed in directly or built by GetResourceMsg from a resource name.
''' </summary>
Public Class SqlBatchPrepareException

    Inherits System.Exception

    Friend Sub New(ByVal msg As String)
        MyBase.New(msg)
    End Sub

    Friend Sub New(ByVal resName As String, ByVal params() As String)
        MyBase.New(GetResourceMsg(resName, params))
    End Sub

End Class
