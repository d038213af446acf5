Namespace ISDSServices.WSDB_Search
''' <summary>
''' Members and order are identical to tISDSSearchInput3SearchScope, so numeric conversion between
''' them holds. ALL and OVM_MAIN are scopes, not box types.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://isds.czechpoint.cz/v20")> _
Public Enum tISDSSearchInputSearchScope

    '''<remarks/>
    ALL

    '''<remarks/>
    OVM

    '''<remarks/>
    OVM_MAIN

    '''<remarks/>
    OVM_REQ

    '''<remarks/>
    OVM_NOTAR

    '''<remarks/>
    OVM_EXEKUT

    '''<remarks/>
    OVM_FO

    '''<remarks/>
    OVM_PFO

    '''<remarks/>
    OVM_PO

    '''<remarks/>
    PO

    '''<remarks/>
    PO_ZAK

    '''<remarks/>
    PO_REQ

    '''<remarks/>
    PFO

    '''<remarks/>
    PFO_REQ

    '''<remarks/>
    PFO_ADVOK

    '''<remarks/>
    PFO_INSSPR

    '''<remarks/>
    PFO_DANPOR

    '''<remarks/>
    PFO_AUDITOR

    '''<remarks/>
    PFO_ZNALEC

    '''<remarks/>
    PFO_TLUMOCNIK

    '''<remarks/>
    FO
End Enum
End Namespace
