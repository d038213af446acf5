' Presents a Windows Forms dialog for editing the database connection settings kept in
' JallevexDS.config in the application's base directory. On load, the fields are filled from the
' stored array. OK writes them back through StoreDBConfig and closes only when that call returns
' True. The check button opens a temporary pool named "Test" against master and refills the
' database combo with databases that contain a databoxSettings table.
Option Explicit On
Imports System.IO

''' <summary>
''' Konfigurační formulář pro Jallevex DS
''' </summary>
Public Class frmSetup
    ''' <summary>
    ''' Zavře formulář
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Setting DialogResult lets a caller that opened the form with ShowDialog see the
        ' cancellation.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Uloží nastavení a zavře formulář
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' When storing fails, the form stays open so the user can correct the values.
        If SaveConfig() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub chckWinAuth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chckWinAuth.CheckedChanged
        ' Windows authentication needs no user name or password, so both fields are disabled while
        ' it is checked.
        txtPwd.Enabled = Not chckWinAuth.Checked
        txtUser.Enabled = Not chckWinAuth.Checked
    End Sub
    ''' <summary>
    ''' Načtení konfiguračního souboru (pokud existuje)
    ''' </summary>
    Private Sub frmSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cfg As Jallevex.DataBox2.ConfigDB = Jallevex.DataBox2.ConfigDB.LoadDBConfig(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "JallevexDS.config"))
        If cfg IsNot Nothing Then
            ' The array is read by position: 0 server, 1 database, 2 Windows authentication flag,
            ' 3 user, 4 password. This matches the argument order passed to StoreDBConfig.
            Dim ar As Array = cfg.GetArray
            txtServer.Text = ar(0)
            cboDatabase.Text = ar(1)
            chckWinAuth.Checked = ar(2)
            txtUser.Text = ar(3)
            txtPwd.Text = ar(4)

            ' Repeats the checkbox rule because assigning an unchanged Checked value raises no
            ' CheckedChanged event.
            txtUser.Enabled = Not chckWinAuth.Checked
            txtPwd.Enabled = Not chckWinAuth.Checked
        End If
    End Sub

    Private Sub btnCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheck.Click
        ' The result is ignored here; the user is told the outcome through message boxes.
        VerifyInfo()
    End Sub
    ''' <summary>
    ''' Uložení nastavení z formuláře do config. souboru Jallevex DS
    ''' </summary>
    Private Function SaveConfig() As Boolean
        Return Jallevex.DataBox2.ConfigDB.StoreDBConfig(txtServer.Text, cboDatabase.Text, chckWinAuth.Checked, txtUser.Text, txtPwd.Text)
    End Function

    Private Function VerifyInfo() As Boolean
        Dim rs As DataConnector.DataConnector.Results.StmtCommandResult
        Dim rsSettings As DataConnector.DataConnector.Results.StmtCommandResult
        Dim dt As DataTable
        ' Connects to master so the test works before any database is chosen. Every exit path
        ' below closes the pool by the name "Test".
        Dim pp As New DataConnector.DataConnector.ConnectionPoolParams("Test", txtServer.Text, "master", chckWinAuth.Checked, txtUser.Text, txtPwd.Text, 5, Nothing, Nothing, 0, False, 0, 0)
        Dim cp As DataConnector.DataConnector.ConnectionPool = Fncs.DBEngine.ConnectionPools.Create(pp)

        Dim cr As DataConnector.DataConnector.Results.ConnectResult = cp.CreateConnect()
        If cr.State <> DataConnector.DataConnector.SqlConnectStateEnum.OK Then
            Fncs.DBEngine.ConnectionPools.Close("Test")
            MsgBox("Test přihlášení k serveru selhal." & vbNewLine & vbNewLine & cr.Exception.Message, MsgBoxStyle.Exclamation, Me.Text)
            Return False
        End If

        Dim s As DataConnector.DataConnector.Session = cr.Session
        ' System databases and the reporting databases are left out of the candidate list.
        rs = s.ExecuteSimpleStmt.CommandSelect("select name from sys.databases where name not in ('master', 'tempdb', 'model', 'msdb', 'ReportServer', 'ReportServerTempDB')", DataConnector.DataConnector.SelectStrategy.SELECTONLY, TriState.UseDefault)
        If rs.State = DataConnector.DataConnector.SqlStmtStateEnum.OK Then
            dt = New DataTable
            dt.Columns.Add("name")
            For Each row As Object() In rs.ActiveResult.Data
                ' The name is bracket-quoted with "]" doubled, so a database named a]b becomes
                ' [a]]b].
                rsSettings = s.ExecuteSimpleStmt.CommandSelect("select 1 from [" & row(0).ToString.Replace("]", "]]") & "]..sysobjects where name = 'databoxSettings' and xtype = 'U'", DataConnector.DataConnector.SelectStrategy.SELECTONLY, TriState.UseDefault)
                ' A database is listed only when this query succeeded with one result set holding
                ' one row. A database whose query fails is simply skipped.
                If rsSettings.State = DataConnector.DataConnector.SqlStmtStateEnum.OK AndAlso
                   rsSettings.Results.Count = 1 AndAlso rsSettings.Results(0).Data.Count = 1 Then
                    dt.Rows.Add(row(0))
                End If
            Next
            ' The typed name is kept because rebinding the combo can change its text. It is
            ' reselected only on an exact match.
            Dim chosen As String = cboDatabase.Text
            cboDatabase.DataSource = dt
            cboDatabase.DisplayMember = "name"
            cboDatabase.ValueMember = "name"
            If cboDatabase.FindStringExact(chosen) >= 0 Then cboDatabase.SelectedIndex = cboDatabase.FindStringExact(chosen)

            Fncs.DBEngine.ConnectionPools.Close("Test")
            MsgBox("Test přihlášení k serveru byl úspěšný.", MsgBoxStyle.Information, Me.Text)
            Return True
        End If
        ' Reached only when the database list query failed; rs.Exception gives the reason.
        Fncs.DBEngine.ConnectionPools.Close("Test")
        MsgBox("Nastala chyba při načítání seznamu databází." & vbNewLine & vbNewLine & rs.Exception.Message, MsgBoxStyle.Exclamation, Me.Text)
        Return False
    End Function
End Class
