''' <summary>
''' Checks the data connector's helper rules without a database. It builds a connection string from
''' login settings and reads it back, including a Windows-login case with no language. It feeds
''' CreateParams both loose values and a single array. It fills resource messages, including one for
''' an unknown key, and builds a known DbException. It formats SQL literals while the thread culture
''' uses a decimal comma, and builds a table from result data that has no column metadata.
''' </summary>
Public Class DataConnectorRulesTests

    <Fact>
    Public Sub ConnectionStringFollowsTheLoginSettings()
        Dim sqlLogin As New SessionConnectionBuilder With {.Server = "127.0.0.1,1433", .Db = "JallevexDS", .User = "ds", .Password = "pw", .Timeout = 10, .Language = "Czech"}
        ' The text is parsed back by SqlConnectionStringBuilder, so the asserts compare parsed
        ' properties rather than key order or spelling.
        Dim csb As New Data.SqlClient.SqlConnectionStringBuilder(sqlLogin.GetConnectionString())
        Assert.Equal("127.0.0.1,1433", csb.DataSource)
        Assert.Equal("JallevexDS", csb.InitialCatalog)
        Assert.Equal("ds", csb.UserID)
        Assert.Equal("pw", csb.Password)
        Assert.Equal(10, csb.ConnectTimeout)
        Assert.Equal("Czech", csb.CurrentLanguage)

        ' The setup program passes no language, and Windows login sends no user.
        Dim winLogin As New SessionConnectionBuilder With {.Server = "srv", .Db = "x", .WinAuth = True, .User = "ds", .Timeout = 5, .Language = Nothing}
        Dim text As String = winLogin.GetConnectionString()
        ' Checked on the raw text, because a parsed builder reports defaults for keys that are
        ' absent.
        Assert.DoesNotContain("Language", text)
        Assert.DoesNotContain("User ID", text)
        Assert.True(New Data.SqlClient.SqlConnectionStringBuilder(text).IntegratedSecurity)
    End Sub

    <Fact>
    Public Sub CreateParamsTakesLooseValuesOrOneArray()
        Dim loose = SqlParamValue.CreateParams(5, "EC", Nothing)
        Assert.Equal(3, loose.Length)
        Assert.Equal("EC", loose(1).Value)
        Assert.Null(loose(2).Value)

        Dim values As Object() = {1, "a"}
        ' Passing one Object() to a ParamArray binds it as the array itself, so two parameters
        ' come out, not one that wraps the array.
        Dim fromArray = SqlParamValue.CreateParams(values)
        Assert.Equal(2, fromArray.Length)
        Assert.Equal("a", fromArray(1).Value)
    End Sub

    <Fact>
    Public Sub ResourceMessagesFillTheirPlaceholders()
        Assert.Contains("dbo.MySp", Functions.GetResourceMsg("EX_SQL_SP_ROUTINENOTFOUND", {"dbo.MySp"}))
        ' An unknown key gives the not-found message naming the key.
        Assert.Contains("EX_NO_SUCH_KEY", Functions.GetResourceMsg("EX_NO_SUCH_KEY", Nothing))

        Dim ex As New DbException("SE01181L_SQL_OC_SP_INVALIDTYPE", {"MySp"})
        Assert.True(ex.IsKnown)
        Assert.Contains("MySp", ex.MessageInfo)
        Assert.Equal(ExceptionTypeEnum.LogicError, ex.Type)
    End Sub

    <Fact>
    Public Sub SqlLiteralsKeepThePointUnderACommaCulture()
        Dim saved = Threading.Thread.CurrentThread.CurrentCulture
        ' cs-CZ uses a comma as decimal separator, so formatting by culture would give "1,5";
        ' Finally restores the culture for later tests.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("cs-CZ")
        Try
            Assert.Equal("1.5", Functions.GetStringFormParam(1.5R))
            Assert.Equal("2.25", Functions.GetStringFormParam(2.25F))
            Assert.Equal("1.5, 7", DataConnector.DataConnector.MSSQL.Db.GetStringFormParams({1.5R, 7}, Nothing))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub ResultDataWithoutMetadataGivesATable()
        ' The 2 matches the column count the table is expected to get when no metadata is given.
        Dim data As New StmtResultData(2)
        data.AddRow({1, "a"})
        Dim dt = data.GetDataTable()
        Assert.Equal(2, dt.Columns.Count)
        Assert.Equal(Of Object)("a", dt.Rows(0)(1))
    End Sub

End Class
