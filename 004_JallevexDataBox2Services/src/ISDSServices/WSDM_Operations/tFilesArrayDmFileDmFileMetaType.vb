' This anonymous-type serializable enum has four members, written in lowercase as declared: main
' is 0, enclosure 1, signature 2 and meta 3.
Namespace ISDSServices.WSDM_Operations
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://isds.czechpoint.cz/v20")> _
Public Enum tFilesArrayDmFileDmFileMetaType

    '''<remarks/>
    main

    '''<remarks/>
    enclosure

    '''<remarks/>
    signature

    '''<remarks/>
    meta
End Enum
End Namespace
