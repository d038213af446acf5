' This anonymous-type serializable enum has four members written to XML by name. Declaration order
' gives GENERAL 0, ADDRESS 1, ICO 2 and DBID 3.
Namespace ISDSServices.WSDB_Search
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://isds.czechpoint.cz/v20")> _
Public Enum tISDSSearchInputSearchType

    '''<remarks/>
    GENERAL

    '''<remarks/>
    ADDRESS

    '''<remarks/>
    ICO

    '''<remarks/>
    DBID
End Enum
End Namespace
