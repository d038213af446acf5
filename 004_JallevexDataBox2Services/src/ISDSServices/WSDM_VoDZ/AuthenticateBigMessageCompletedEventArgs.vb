Namespace ISDSServices.WSDM_VoDZ

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0")> _
Public Delegate Sub AuthenticateBigMessageCompletedEventHandler(ByVal sender As Object, ByVal e As AuthenticateBigMessageCompletedEventArgs)
End Namespace
