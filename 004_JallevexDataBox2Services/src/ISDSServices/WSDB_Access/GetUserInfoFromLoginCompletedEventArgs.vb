Namespace ISDSServices.WSDB_Access

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0")> _
Public Delegate Sub GetUserInfoFromLoginCompletedEventHandler(ByVal sender As Object, ByVal e As GetUserInfoFromLoginCompletedEventArgs)
End Namespace
