Public Class Test

    ''' <summary>
    ''' Rebuilds a DeliveryInfo from stored signature bytes by wrapping them in a signed-delivery
    ''' output with an empty status.
    ''' </summary>
    Public Shared Function DeliveryInfoCreateFromDB(dt As Byte()) As Jallevex.DataBox2.Services.DeliveryInfo
        Dim soi As New Jallevex.DataBox2.Services.ISDSServices.WSDM_Info.tSignDelivMessOutput
        soi.dmSignature = dt
        soi.dmStatus = New Jallevex.DataBox2.Services.ISDSServices.WSDM_Info.tStatus
        Return Jallevex.DataBox2.Services.DeliveryInfo.CreateFromSignedMessageOutput(soi)
    End Function


End Class
