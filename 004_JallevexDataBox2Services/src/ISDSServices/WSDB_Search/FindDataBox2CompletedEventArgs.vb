Namespace ISDSServices.WSDB_Search

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0")> _
Public Delegate Sub FindDataBox2CompletedEventHandler(ByVal sender As Object, ByVal e As FindDataBox2CompletedEventArgs)
End Namespace
