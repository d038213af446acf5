' This serializable enum has ten members and is kept out of any exported XML schema by
' IncludeInSchema false. Members map to XML names as written, from ciDoneBy at 0 to ciTransID at
' 9.
Namespace ISDSServices.WSDB_Search
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://isds.czechpoint.cz/v20", IncludeInSchema:=false)> _
Public Enum ItemsChoiceType

    '''<remarks/>
    ciDoneBy

    '''<remarks/>
    ciNewCapacity

    '''<remarks/>
    ciNewFrom

    '''<remarks/>
    ciNewTo

    '''<remarks/>
    ciOldCapacity

    '''<remarks/>
    ciOldFrom

    '''<remarks/>
    ciOldTo

    '''<remarks/>
    ciPDZID

    '''<remarks/>
    ciRecipientID

    '''<remarks/>
    ciTransID
End Enum
End Namespace
