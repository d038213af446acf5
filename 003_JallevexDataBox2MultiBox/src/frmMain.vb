' The main window starts each mailbox operation by hand. Some buttons open a modal dialog, each
' created fresh, shown, then disposed. The rest loop over the account ids from
' ConfigRunningValues.GetEnabledAcctIds and call a static operation for each account, mostly
' passing the date in DateTimePickerOdData. The load handler sets that date to 90 days back and
' shows the assembly version.
Imports Jallevex.DataBox2.MultiBox.Forms
Imports System.Reflection
Public Class frmMain

#Region "Form Methods"
    Private Sub btnSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetup.Click
        ' A new dialog is built on each click and disposed after it closes, so nothing from one
        ' opening carries into the next.
        Dim settingsForm As New frmSettings
        If settingsForm.ShowDialog() = DialogResult.OK Then
        End If
        settingsForm.Dispose()
    End Sub

    Private Sub btnDownloadOutgoingMessages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDownloadOutgoingMessages.Click
        Dim outgoingMessages As New frmOutgoingMessages()
        ' Init runs before ShowDialog to set the download type; the Zfo button below opens this
        ' same form with ProcessDownloadTypeEnum.Zfo instead.
        outgoingMessages.Init(ProcessDownloadTypeEnum.Message)
        If outgoingMessages.ShowDialog() = DialogResult.OK Then
        End If
        outgoingMessages.Dispose()
    End Sub

    Private Sub btnDownloadOutgoingZfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDownloadOutgoingZfo.Click
        Dim outgoingMessages As New frmOutgoingMessages()
        outgoingMessages.Init(ProcessDownloadTypeEnum.Zfo)
        If outgoingMessages.ShowDialog() = DialogResult.OK Then
        End If
        outgoingMessages.Dispose()
    End Sub

    Private Sub btnDeliveryInfo_Click(sender As Object, e As EventArgs) Handles btnDeliveryInfo.Click
        ' Accounts are handled one after another inside the click handler; with no enabled
        ' accounts the loop does nothing.
        For Each acctId In ConfigRunningValues.GetEnabledAcctIds()
            OpDeliveryInfo.GetDeliveryInfo(acctId, DateTimePickerOdData.Value, Nothing)
        Next
    End Sub

    Private Sub btnDeliveryInfoChanges_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeliveryInfoChanges.Click
        For Each acctId In ConfigRunningValues.GetEnabledAcctIds()
            OpDeliveryInfo.GetDeliveryInfoOfChanges(acctId, DateTimePickerOdData.Value, Nothing)
        Next
    End Sub

    Private Sub btnReceiveIncomingMessages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReceiveIncomingMessages.Click
        For Each acctId In ConfigRunningValues.GetEnabledAcctIds()
            OpIncomingDownloadMessages.IncomingDownloadMessages(acctId, DateTimePickerOdData.Value, Nothing, Nothing, "-1", True)
        Next
    End Sub

    Private Sub sendButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles sendButton.Click
        For Each acctId In ConfigRunningValues.GetEnabledAcctIds()
            ' Sending takes only the account id, so the date picker has no effect on this button.
            OpOutgoingSendMessages.OutgoingSendMessages(acctId)
        Next
    End Sub

    Private Sub allButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles allButton.Click
        For Each acctId In ConfigRunningValues.GetEnabledAcctIds()
            ' Runs OpAll once per enabled account, with the same picker date as the separate
            ' download buttons.
            OpAll.All(acctId, DateTimePickerOdData.Value)
        Next
    End Sub

    Private Sub btnCheckIDDatabox_Click(sender As Object, e As EventArgs) Handles btnCheckIDDatabox.Click
        Dim frmSchranka As New frmOveritIDDatoveSchranky
        frmSchranka.ShowDialog()
        frmSchranka.Dispose()
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'cislo verze 
        ' The program's own assembly: GetEntryAssembly is Nothing where the window runs hosted in
        ' another application domain.
        lblVerzeCislo.Text = Assembly.GetExecutingAssembly().GetName().Version.ToString
        ' Today has no time part, so the default is midnight 90 days before the current date.
        DateTimePickerOdData.Value = Today.AddDays(-90)
    End Sub

    ''' <summary>
    ''' This handler serves both the viewer button and the large-message button, so both open
    ''' the viewer; the large-message button makes it download a large (VoDZ) message.
    ''' </summary>
    Private Sub btnDownloadIncomingMsgToViewer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDownloadIncomingMsgToViewer.Click, ButtonVODZ.Click
        Dim viewerForm As New frmDownloadIncomingMsgToViewer
        ' True only when ButtonVODZ raised the click; it is set before ShowDialog so the viewer
        ' has the flag when it opens.
        viewerForm.IsVoDZ = sender Is ButtonVODZ
        viewerForm.ShowDialog()
        viewerForm.Dispose()
    End Sub

    Private Sub btnDeliveryInfoIncoming_Click(sender As Object, e As EventArgs) Handles btnDeliveryInfoIncoming.Click
        For Each acctId In ConfigRunningValues.GetEnabledAcctIds()
            OpDeliveryInfo.GetDeliveryInfoIncominngMessages(acctId, DateTimePickerOdData.Value, Nothing, Nothing, "-1")
        Next
    End Sub


    Private Sub commercialMessagesButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles commercialMessagesButton.Click

    End Sub

    Private Sub btnZFO_Click(sender As Object, e As EventArgs) Handles btnZFO.Click
        ' Follows the same create, ShowDialog, Dispose sequence as the other dialog buttons.
        Dim zfoVodzForm = New frmZFOVODZ
        zfoVodzForm.ShowDialog()
        zfoVodzForm.Dispose()
    End Sub
#End Region

End Class
