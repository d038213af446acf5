Namespace ISDSServices.WSDM_VoDZ

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0")> _
Public Delegate Sub CreateBigMessageCompletedEventHandler(ByVal sender As Object, ByVal e As CreateBigMessageCompletedEventArgs)
End Namespace
