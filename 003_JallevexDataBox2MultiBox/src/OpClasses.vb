''' <summary>
''' Runs one worker from 002 for a window: the progress window shows it, and its modal loop keeps
''' the calling window's messages flowing (frmOutgoingMessages adds rows through Invoke) until the
''' worker has ended. Returns False when the worker did not start or the user pressed Stop.
''' </summary>
Friend Module OpRun
    Friend Function RunOperation(caption As String, ui As IUIObject, result As Object, createWorker As Func(Of InterOpObject, IOperationWorker)) As Boolean
        Dim dlg As New frmProgress
        Dim interOp As New InterOpObject(caption, DataBoxInstance, ui, dlg, True, True, False, result)
        Dim fEx As Exception = Nothing
        Try
            ' The worker registers itself as interOp.Worker.
            Dim worker As IOperationWorker = createWorker(interOp)
            dlg.Init(interOp)
            worker.Start(fEx)
        Catch ex As Exception
            fEx = ex
        End Try
        If fEx IsNot Nothing Then
            MsgBox(fEx.Message, MsgBoxStyle.Critical, caption)
        Else
            dlg.ShowDialog()
        End If
        dlg.Dispose()
        Return fEx Is Nothing AndAlso Not dlg.StopPressed
    End Function
End Module

Public Class OpOutgoingSendMessages
    Public Shared Function OutgoingSendMessages(dataBoxId As String) As Boolean
        Return RunOperation("Odeslání zpráv - " & dataBoxId, Nothing, Nothing, Function(i) New Workers.OutgoingSendMessages(i, dataBoxId))
    End Function
End Class

Public Class OpIncomingDownloadMessages
    Public Shared Function IncomingDownloadMessages(dataBoxId As String, fromDate As Date?, toDate As Date?, organizationUnitNumber As String, messageStatus As String, onlyNotDownloaded As Boolean) As Boolean
        Return RunOperation("Stažení zpráv - " & dataBoxId, Nothing, Nothing, Function(i) New Workers.IncomingDownloadMessages(i, dataBoxId, fromDate, toDate, organizationUnitNumber, messageStatus, onlyNotDownloaded))
    End Function
End Class

Public Class OpDeliveryInfo
    Public Shared Function GetDeliveryInfo(dataBoxId As String, fromDate As Date?, toDate As Date?) As Boolean
        Return RunOperation("Stažení doručenek odchozích zpráv - " & dataBoxId, Nothing, Nothing, Function(i) New Workers.DeliveryInfoOfAllSentMessages(i, dataBoxId, fromDate, toDate))
    End Function

    Public Shared Function GetDeliveryInfoOfChanges(dataBoxId As String, fromDate As Date?, toDate As Date?) As Boolean
        Return RunOperation("Stažení změn doručenek odchozích zpráv - " & dataBoxId, Nothing, Nothing, Function(i) New Workers.DeliveryInfoOfChanges(i, dataBoxId, fromDate, toDate))
    End Function

    Public Shared Function GetDeliveryInfoIncominngMessages(dataBoxId As String, fromDate As Date?, toDate As Date?, organizationUnitNumber As String, messageStatus As String) As Boolean
        Return RunOperation("Stažení doručenek příchozích zpráv - " & dataBoxId, Nothing, Nothing, Function(i) New Workers.DeliveryInfoOfAllIncommingMessages(i, dataBoxId, fromDate, toDate, organizationUnitNumber, messageStatus))
    End Function
End Class

Public Class OpAll
    ''' <summary>
    ''' Send, receive, delivery infos of sent messages (changes) and of received messages, one
    ''' after another; a Stop pressed in one of them ends the rest.
    ''' </summary>
    Public Shared Sub All(dataBoxId As String, fromDate As Date?)
        If Not OpOutgoingSendMessages.OutgoingSendMessages(dataBoxId) Then Return
        If Not OpIncomingDownloadMessages.IncomingDownloadMessages(dataBoxId, fromDate, Nothing, Nothing, "-1", True) Then Return
        If Not OpDeliveryInfo.GetDeliveryInfoOfChanges(dataBoxId, fromDate, Nothing) Then Return
        OpDeliveryInfo.GetDeliveryInfoIncominngMessages(dataBoxId, fromDate, Nothing, Nothing, "-1")
    End Sub
End Class

''' <summary>
''' The calling window is the IUIObject the GetInfo workers hand their rows to.
''' </summary>
Public Class OpOutgoingDownloadedMessages
    Public Shared Function OutgoingDownloadedMessagesGetInfo(ui As IUIObject, dataBoxId As String, fromDate As Date?, toDate As Date?, result As Object) As Boolean
        Return RunOperation("Odeslané zprávy - " & dataBoxId, ui, result, Function(i) New Workers.OutgoingDownloadedMessagesGetInfo(i, dataBoxId, fromDate, toDate))
    End Function

    Public Shared Function OutgoingDownloadedMessagesStore(ui As IUIObject, dataBoxId As String, toDo As List(Of DataObjects.OutgoingDownloadedMessage)) As Boolean
        Return RunOperation("Uložení odeslaných zpráv - " & dataBoxId, ui, Nothing, Function(i) New Workers.OutgoingDownloadedMessagesStore(i, dataBoxId, toDo))
    End Function

    Public Shared Function OutgoingDownloadedZfoGetInfo(ui As IUIObject, dataBoxId As String, fromDeliveryDate As Date, toDeliveryDate As Date, onlyWithoutZfo As Boolean, onlyAccepted As Boolean, result As Object) As Boolean
        Return RunOperation("ZFO odeslaných zpráv - " & dataBoxId, ui, result, Function(i) New Workers.OutgoingDownloadedZfoGetInfo(i, dataBoxId, fromDeliveryDate, toDeliveryDate, onlyWithoutZfo, onlyAccepted))
    End Function

    ''' <summary>
    ''' The ZFO files are stored packed when that makes them smaller.
    ''' </summary>
    Public Shared Function OutgoingDownloadedZfoStore(ui As IUIObject, dataBoxId As String, toDo As List(Of DataObjects.OutgoingDownloadedMessage), overwriteArchive As Boolean) As Boolean
        Return RunOperation("Stažení ZFO odeslaných zpráv - " & dataBoxId, ui, Nothing, Function(i) New Workers.OutgoingDownloadedZfoStore(i, dataBoxId, toDo, overwriteArchive, True))
    End Function
End Class
