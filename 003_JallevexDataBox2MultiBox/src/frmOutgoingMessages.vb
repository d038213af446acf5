' Lists the outgoing messages of a chosen data box over a date range and stores the ones the user
' ticks, in one of two modes fixed by Init: Zfo or Message. Init must run before the form loads,
' because Load binds the grid to the list that Init creates. A search clears that shared list and
' passes the form to OpOutgoingDownloadedMessages as the IUIObject. Items reported through
' ResponseItemComplete are added to the list on the UI thread. The ticks and the "all" checkbox
' are then set to defaults, and the download button sends only the ticked items back to the
' service.
Imports System.ComponentModel
Imports Jallevex.DataBox2.DataObjects
Imports Jallevex.DataBox2.Services

Public Class frmOutgoingMessages
    Implements IUIObject

    ''' <summary>
    ''' Set by Init. It picks which service calls the search and download buttons make, and in
    ''' Message mode which texts and controls the form shows.
    ''' </summary>
    Private _processType As ProcessDownloadTypeEnum
    ''' <summary>
    ''' Master list of results. The grid may show a filtered copy of it, but the tick helpers and
    ''' the download button read this list.
    ''' </summary>
    Private _lst As BindingList(Of OutgoingDownloadedMessage)
    Private _dlgtDownloadedOutgoingResultItemInfo As dlgtDownloadedOutgoingResultItemInfo

    ''' <summary>
    ''' Invoke runs this handler on the form's UI thread, whatever thread reports the item.
    ''' </summary>
    Public Delegate Sub dlgtDownloadedOutgoingResultItemInfo(item As OutgoingDownloadedMessage, isFirst As Boolean, isLast As Boolean)

    Public Sub Init(processType As ProcessDownloadTypeEnum)
        _processType = processType
        _lst = New BindingList(Of OutgoingDownloadedMessage)
        'Vytvoření delegáta pro výstup hlavičkových informací v případě výpisu
        _dlgtDownloadedOutgoingResultItemInfo = AddressOf fncDlgtDownloadedOutgoingResultItemInfo
        ' In Message mode the downloaded column shows ISIsMessageIn. The options that only the Zfo
        ' calls read are hidden.
        If processType = ProcessDownloadTypeEnum.Message Then
            Text = "Jallevex - stažení odeslaných zpráv"
            lblHdrInfo.Text = "Stažení odeslaných datových zpráv"
            lblHdrInfo2.Text = "Umožňuje stáhnout odeslané zprávy, které jste odeslali mimo Jallevex. Stáhne všechny zprávy za posledních 90 dní. Stahované zprávy nebudou obsahovat dokumenty, ale Jallevex Vám umožňuje stáhnout soubory ZFO, které jsou kompletní. Zprávy, které už v Evoliu jsou, nebudou staženy. Komunikace s ISDS může trvat dlouho - závisí na počtu zpráv a rychlosti připojení k Internetu."
            chckOnlyAccepted.Visible = False
            chckOnlyNotDownloaded.Visible = False
            colDownloaded.DataPropertyName = "ISIsMessageIn"
            btnDownload.Text = "Uložit"
            colDownload.HeaderText = "Uložit"
            colDownloaded.HeaderText = "Uložené"
            chckOverwriteArchive.Visible = False
        End If
    End Sub

    Private Sub frmOutgoingMessages_Load(sender As Object, e As EventArgs) Handles Me.Load
        cboDatabox.DataSource = ConfigRunningValues.GetListOfAccount
        cboDatabox.DisplayMember = "Owner"
        cboDatabox.ValueMember = "DataBoxId"
        dgv.AutoGenerateColumns = False
        BindingSourceZpravy.DataSource = _lst
        ' Bound again now that the source has its list, or Mono's grid leaves the cells empty.
        dgv.DataSource = Nothing
        dgv.DataSource = BindingSourceZpravy
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        _lst.Clear()
        Select Case _processType
            Case ProcessDownloadTypeEnum.Zfo
                ' The end date is stretched to the last second of its day, so a To value of 14:30
                ' becomes 23:59:59 that day. Zfo mode also trims the start to midnight, while
                ' Message mode passes the start with its time of day.
                OpOutgoingDownloadedMessages.OutgoingDownloadedZfoGetInfo(Me, cboDatabox.SelectedValue, dtFromDate.Value.Date, dtToDate.Value.Date.AddDays(1).AddSeconds(-1), chckOnlyNotDownloaded.Checked, chckOnlyAccepted.Checked, _lst)
            Case ProcessDownloadTypeEnum.Message
                OpOutgoingDownloadedMessages.OutgoingDownloadedMessagesGetInfo(Me, cboDatabox.SelectedValue, dtFromDate.Value, dtToDate.Value.Date.AddDays(1).AddSeconds(-1), _lst)
        End Select
        If _lst.Count < 1 Then
            lblEmptyResult.Text = "Zadaným podmínkám neodpovídá žádná zpráva."
            btnDownload.Enabled = False
        Else
            lblEmptyResult.Text = String.Format("Nalezeno {0} zpráv", _lst.Count)
            btnDownload.Enabled = True
        End If
        ' When "all" was ticked or indeterminate, clearing it fires its handler, which unticks
        ' every item, so the toggle in CheckUncheckAll(True) then ticks each item that is not
        ' archived.
        If chckSelection.Checked Then chckSelection.Checked = False
        CheckUncheckAll(True)
        ' Once the Staženo filter has been used, the grid shows a filtered copy; it is built again.
        If BindingSourceZpravy.DataSource IsNot _lst Then CheckBoxStazeno_CheckStateChanged(Nothing, Nothing)
    End Sub

    Private Sub fncDlgtDownloadedOutgoingResultItemInfo(item As OutgoingDownloadedMessage, isFirst As Boolean, isLast As Boolean)
        ' A batch of several items raises no list events until the last one. That item turns
        ' events back on and resets the bindings, so the grid redraws once. A single item (first
        ' and last) is added with events on.
        If (isFirst And Not isLast) Then
            _lst.RaiseListChangedEvents = False
        ElseIf (Not isFirst And isLast) Then
            _lst.RaiseListChangedEvents = True
            _lst.ResetBindings()
        End If
        _lst.Add(item)
    End Sub

    Public Sub ResponseItemComplete(item As Object, isFirst As Boolean, isLast As Boolean) Implements IUIObject.ResponseItemComplete
        Invoke(_dlgtDownloadedOutgoingResultItemInfo, CType(item, OutgoingDownloadedMessage), isFirst, isLast)
    End Sub

    Private _isCheckChanging As Boolean
    Private Sub chckSelection_CheckStateChanged(sender As Object, e As EventArgs) Handles chckSelection.CheckStateChanged
        CheckUncheckAll(False)
        dgv.Refresh()
    End Sub

    Private Sub CheckUncheckAll(setDefaultCheck As Boolean)
        ' Changing chckSelection inside this method fires its CheckStateChanged again, and this
        ' flag stops that nested call from reworking the ticks.
        If _isCheckChanging Then Return
        _isCheckChanging = True
        If _lst.Count > 0 Then
            ' A click that cycles the three-state box into Indeterminate is treated as "untick
            ' all".
            If chckSelection.CheckState = CheckState.Indeterminate Then
                chckSelection.CheckState = CheckState.Unchecked
            End If
            Dim isUncheck, isCheck As Boolean
            isUncheck = False : isCheck = False
            ' On a user click every item copies the "all" state. On a new list each tick is
            ' toggled, but archived items always end up unticked, and the two flags record which
            ' states occurred.
            For Each itm In _lst
                'došlo ke změně stavu checkboxu "vše" - check = označit vše, jinak odznačit vše
                If Not setDefaultCheck Then
                    itm.ChckDownload = (chckSelection.CheckState = CheckState.Checked)
                Else
                    'načtení seznamu
                    'třeba nastavit checkbox "vše" i v tomto stavu
                    'pokud je itm "stáhnout" nezaškrtnut
                    ' - přepnout do označení zatržení
                    ' - dj. pokud je odškrtnuto
                    itm.ChckDownload = Not itm.ChckDownload AndAlso Not itm.Archived
                    If Not itm.ChckDownload Then
                        isUncheck = True
                    Else
                        isCheck = True
                    End If
                End If
            Next
            'aktuální jen při načítání nového seznamu z ISDS
            If setDefaultCheck Then
                ' For example, with three results of which one is archived, two are ticked and one
                ' is not, so the "all" box shows Indeterminate.
                If isUncheck AndAlso isCheck Then
                    chckSelection.ThreeState = True
                    chckSelection.CheckState = CheckState.Indeterminate
                ElseIf isUncheck Then
                    chckSelection.CheckState = CheckState.Unchecked
                Else
                    chckSelection.CheckState = CheckState.Checked
                End If
            End If
        End If
        _isCheckChanging = False
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        Dim lstDownload = New List(Of OutgoingDownloadedMessage)
        ' Reads the master list, so ticked items hidden by the Staženo filter are still stored.
        For Each itm In _lst
            If itm.ChckDownload Then lstDownload.Add(itm)
        Next
        If lstDownload.Count < 1 Then
            MsgBox("Není nic ke zpracování", MsgBoxStyle.Information, Text)
            Return
        End If
        Select Case _processType
            Case ProcessDownloadTypeEnum.Message
                OpOutgoingDownloadedMessages.OutgoingDownloadedMessagesStore(Me, cboDatabox.SelectedValue, lstDownload)
            Case ProcessDownloadTypeEnum.Zfo
                ' Only the Zfo store takes the overwrite option.
                OpOutgoingDownloadedMessages.OutgoingDownloadedZfoStore(Me, cboDatabox.SelectedValue, lstDownload, chckOverwriteArchive.Checked)
        End Select
    End Sub

    ''' <summary>
    ''' The grid shows a new list built from _lst that holds the same items, so ticks made in the
    ''' grid reach _lst. In Zfo mode a message counts as downloaded when it has its ZFO.
    ''' </summary>
    Private Sub CheckBoxStazeno_CheckStateChanged(sender As Object, e As EventArgs) Handles CheckBoxStazeno.CheckStateChanged
        If CheckBoxStazeno.CheckState = CheckState.Checked Then
            ' The filtered list is a snapshot, so an item whose status changes after storing stays
            ' in this view until the filter changes or a new search runs.
            BindingSourceZpravy.DataSource = New BindingList(Of OutgoingDownloadedMessage)((From x In _lst Where If(_processType = ProcessDownloadTypeEnum.Zfo, x.HasZfo, x.ISIsMessageIn)).ToList)
        End If
        If CheckBoxStazeno.CheckState = CheckState.Indeterminate Then
            BindingSourceZpravy.DataSource = _lst
        End If
        If CheckBoxStazeno.CheckState = CheckState.Unchecked Then
            BindingSourceZpravy.DataSource = New BindingList(Of OutgoingDownloadedMessage)((From x In _lst Where Not If(_processType = ProcessDownloadTypeEnum.Zfo, x.HasZfo, x.ISIsMessageIn)).ToList)
        End If
        ' Passing True also refreshes the metadata, so the grid rebuilds its rows for the new
        ' list.
        BindingSourceZpravy.ResetBindings(True)
    End Sub
End Class
