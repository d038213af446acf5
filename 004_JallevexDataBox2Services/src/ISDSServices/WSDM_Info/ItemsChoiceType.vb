' This serializable enum has four members and is left out of exported XML schema by
' IncludeInSchema false. Order runs from dmFromDate at 0 to dmYear at 3.
Namespace ISDSServices.WSDM_Info
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://isds.czechpoint.cz/v20", IncludeInSchema:=false)> _
Public Enum ItemsChoiceType

    '''<remarks/>
    dmFromDate

    '''<remarks/>
    dmMonth

    '''<remarks/>
    dmToDate

    '''<remarks/>
    dmYear
End Enum
End Namespace
