Namespace ISDSServices.WSDM_Operations

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0")> _
Public Delegate Sub SignedMessageDownloadCompletedEventHandler(ByVal sender As Object, ByVal e As SignedMessageDownloadCompletedEventArgs)
End Namespace
