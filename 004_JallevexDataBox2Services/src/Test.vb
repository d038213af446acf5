''' <summary>
''' Builds a DeliveryInfo from raw signature bytes by wrapping them, with a new empty tStatus, in a
''' signed delivery output passed to CreateFromSignedMessageOutput.
''' </summary>
Public Class Test

    Public Shared Function DeliveryInfoCreateFromDB(signature As Byte()) As Jallevex.DataBox2.Services.DeliveryInfo
        Dim signedOutput As New Jallevex.DataBox2.Services.ISDSServices.WSDM_Info.tSignDelivMessOutput
        signedOutput.dmSignature = signature
        signedOutput.dmStatus = New Jallevex.DataBox2.Services.ISDSServices.WSDM_Info.tStatus
        Return Jallevex.DataBox2.Services.DeliveryInfo.CreateFromSignedMessageOutput(signedOutput)
    End Function


End Class
