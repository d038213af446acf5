''' <summary>
''' Keeps the login settings of a pool and makes the SqlClient connection string from them.
''' </summary>
Friend Class SessionConnectionBuilder

    Public Property Server As String
    Public Property Db As String
    Public Property WinAuth As Boolean
    Public Property User As String
    Public Property Password As String
    Public Property Timeout As Integer
    ''' <summary>
    ''' Left out of the connection string when Nothing or empty.
    ''' </summary>
    Public Property Language As String

    Public Function GetConnectionString() As String
        Dim csb As New Data.SqlClient.SqlConnectionStringBuilder With {
            .DataSource = Server,
            .InitialCatalog = If(Db, ""),
            .IntegratedSecurity = WinAuth,
            .ConnectTimeout = Timeout,
            .Pooling = True
        }
        If Not WinAuth Then
            csb.UserID = If(User, "")
            csb.Password = If(Password, "")
        End If
        If Not String.IsNullOrEmpty(Language) Then csb.CurrentLanguage = Language
        Return csb.ConnectionString
    End Function

    ''' <summary>
    ''' Drops the stored credentials.
    ''' </summary>
    Public Sub Close()
        User = Nothing
        Password = Nothing
    End Sub

End Class
