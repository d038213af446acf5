' This anonymous-type serializable enum has five members written to XML by name. Declaration order
' gives GENERAL 0, ADDRESS 1, ICO 2, IDOVM 3 and DBID 4.
Namespace ISDSServices.WSDB_Search
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://isds.czechpoint.cz/v20")> _
Public Enum tISDSSearchInput3SearchType

    '''<remarks/>
    GENERAL

    '''<remarks/>
    ADDRESS

    '''<remarks/>
    ICO

    '''<remarks/>
    IDOVM

    '''<remarks/>
    DBID
End Enum
End Namespace
