' Records the outcome of databox operations in the databoxOperationLog table through a
' DatabaseConnector supplied by the caller; any exception is flattened to text by
' GetExceptionText.
Imports System.Text
Imports DataConnector.DataConnector

Public Class DataBoxManager
    Private Shared dbc As DatabaseConnector

    ''' <summary>
    ''' Writes one row to databoxOperationLog, stamped with local time from Now. A status with no
    ''' exception leaves the Exception column empty.
    ''' </summary>
    Public Shared Sub StoreOperationStatus(dbc As DatabaseConnector, dataBoxId As String, operation As String, statusCode As String, statusMessage As String, statusRefNumber As String, messageId As String, messageTableName As String, exception As Exception, externalId As String)
        ' Each argument maps to one column, and the insert runs outside a transaction. The
        ' connector must already be connected, because RawInsert calls through its session.
        dbc.RawInsert("databoxOperationLog", {
                          New SqlParam("TableName", messageTableName),
                          New SqlParam("MessageId", messageId),
                          New SqlParam("Operation", operation),
                          New SqlParam("StatusCode", statusCode),
                          New SqlParam("StatusMessage", statusMessage),
                          New SqlParam("RefNumber", statusRefNumber),
                          New SqlParam("Time", Now),
                          New SqlParam("Exception", If(exception Is Nothing, Nothing, GetExceptionText(exception))),
                          New SqlParam("ExternalId", externalId),
                          New SqlParam("DataBoxId", dataBoxId)
                      }, False, -2)
    End Sub

    ''' <summary>
    ''' Builds one text block per exception, holding ToString, Message and StackTrace in that order.
    ''' It then recurses into the inner exception after a dashed separator, so a chain of two
    ''' exceptions yields two blocks.
    ''' </summary>
    Protected Shared Function GetExceptionText(exception As Exception) As String
        Dim sb As New StringBuilder
        sb.Append("Exception: ").Append(exception.ToString()).AppendLine()
        sb.Append("Exception message: ").Append(exception.Message).AppendLine()
        sb.Append("Stack: ").Append(exception.StackTrace)
        If exception.InnerException IsNot Nothing Then
            sb.AppendLine("-----------")
            sb.Append(GetExceptionText(exception.InnerException))
        End If

        Return sb.ToString()
    End Function


End Class
