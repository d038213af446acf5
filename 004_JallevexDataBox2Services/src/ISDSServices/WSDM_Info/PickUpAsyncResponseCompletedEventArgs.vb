Namespace ISDSServices.WSDM_Info

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0")> _
Public Delegate Sub PickUpAsyncResponseCompletedEventHandler(ByVal sender As Object, ByVal e As PickUpAsyncResponseCompletedEventArgs)
End Namespace
