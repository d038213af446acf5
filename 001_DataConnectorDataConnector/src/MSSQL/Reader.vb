' Runs a query through an SqlDataAdapter's select command and hands out the rows either one at a
' time or all at once. Read pushes each row to an IDbReader one row behind the cursor, so the
' final row can carry an end flag, and then signals ReaderResultComplete. ReadSync gathers the
' rows of every result set into one list. Both close the reader and dispose the adapter on success
' and on failure.
Namespace MSSQL
Public Class Reader
    Private _adapter As SqlClient.SqlDataAdapter
    Private _objReader As IDbReader
    Friend Sub New(adapter As SqlClient.SqlDataAdapter, objReader As IDbReader)
        _adapter = adapter
        _objReader = objReader
    End Sub

    Public Sub Read(behavior As CommandBehavior)
        ' Each instance can read only once: the adapter is disposed and cleared afterwards, so a
        ' second call fails.
        Dim reader As SqlClient.SqlDataReader = _adapter.SelectCommand.ExecuteReader(behavior)
        Try
            ' An empty result still calls the callback once, with Nothing and the end flag set.
            If reader.HasRows = False Then
                reader.Close() : reader = Nothing
                _adapter.Dispose() : _adapter = Nothing
                _objReader.ReaderRowReaded(Nothing, True)
            ElseIf reader.Read() = False Then
                reader.Close() : reader = Nothing
                _adapter.Dispose() : _adapter = Nothing
                _objReader.ReaderRowReaded(Nothing, True)
            Else
                Dim objs() As Object
                ReDim objs(0 To reader.FieldCount - 1)
                reader.GetValues(objs)
                ' Rows are buffered one ahead. With rows A and B, A is held; reading B succeeds,
                ' so A is sent with False; the next read fails, so B is sent with True.
                Do
                    If reader.Read() = False Then
                        reader.Close() : reader = Nothing
                        _adapter.Dispose() : _adapter = Nothing
                        _objReader.ReaderRowReaded(objs, True)
                        Exit Do
                    End If
                    ' A fresh array is allocated for each row because the previous one has been
                    ' handed to the callback.
                    Dim lastObjs() As Object = objs
                    ReDim objs(0 To reader.FieldCount - 1)
                    reader.GetValues(objs)
                    _objReader.ReaderRowReaded(lastObjs, False)
                Loop
            End If
        Catch
            ' A failed read or callback still releases the reader, so the connection can run
            ' other commands.
            If Not reader Is Nothing Then reader.Close()
            If Not _adapter Is Nothing Then _adapter.Dispose() : _adapter = Nothing
            Throw
        End Try

        _objReader.ReaderResultComplete()
        _objReader = Nothing
    End Sub


    Public Shared Function ReadSync(query As String,
                                    db As Db,
                                    timeout As Integer) As List(Of Object())
        Dim olst As List(Of Object()) = Nothing
        Dim ada As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(query, db.Connection)
        ' A negative timeout keeps the command's default.
        If timeout >= 0 Then ada.SelectCommand.CommandTimeout = timeout
        Dim reader As SqlClient.SqlDataReader = ada.SelectCommand.ExecuteReader()
        olst = New List(Of Object())
        Try
            Do
                If reader.HasRows = True Then
                    ' Rows from all result sets go into one list with no marker between sets, and
                    ' each row is sized by its own set's visible field count.
                    Dim fc As Integer = reader.VisibleFieldCount
                    Dim r() As Object
                    Do While reader.Read()
                        ReDim r(0 To fc - 1)
                        reader.GetValues(r)
                        olst.Add(r)
                    Loop
                End If
                If reader.NextResult() = False Then
                    reader.Close()
                    reader = Nothing
                    ada.SelectCommand.Dispose()
                    ada.Dispose()
                    ada = Nothing
                    Exit Do
                End If
            Loop
        Catch
            ' A failed read still releases the reader, so the connection can run other commands.
            If Not reader Is Nothing Then reader.Close()
            If Not ada Is Nothing Then ada.SelectCommand.Dispose() : ada.Dispose()
            Throw
        End Try
        Return olst
    End Function
End Class
End Namespace
