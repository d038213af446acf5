' These are callbacks for a list download delivered in parts. PartDownloaded may set isStopCommand
' to ask for a stop, and DownloadComplete reports state and exception.
Imports Jallevex.DataBox2.Services.ISDSServices.WSDM_Info

Public Interface IListOfMessagesPartialResult
    Sub PartDownloaded(dataBoxId As String, list As Jallevex.DataBox2.Services.ISDSServices.WSDM_Info.tListOfMessOutput, countSum As Integer, ByRef isStopCommand As Boolean)
    Sub DownloadComplete(dataBoxId As String, countSum As Integer, state As Integer, ex As Exception)
End Interface
