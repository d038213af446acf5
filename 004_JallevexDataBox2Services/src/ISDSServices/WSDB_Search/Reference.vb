' Types exchanged with the search service, mapped by XmlSerializer onto elements of the service
' namespace. A request is a tFindDBInput wrapping one tDbOwnerInfo; the reply, tFindDBOuput,
' carries a tDbOwnersArray of tDbOwnerInfoExt records plus a tDbReqStatus. Each property simply
' reads and writes its private field with no checks, so any value, Nothing included, is kept as
' set. IsNullable:=true makes a Nothing value go out as an element marked xsi:nil instead of being
' left out, and a nil element read back gives Nothing. The CompletedEventArgs classes carry the
' outcome of asynchronous calls; FindDataBoxCompletedEventArgs alone offers a typed Result.
Option Strict Off
Option Explicit On

Imports System

Namespace ISDSServices.WSDB_Search
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tFindDBInput
        
        ''' <summary>
        ''' This element is not marked nillable, so a Nothing here leaves the dbOwnerInfo element
        ''' out of the request entirely rather than sending it as nil.
        ''' </summary>
        Private dbOwnerInfoField As tDbOwnerInfo
        
        '''<remarks/>
        Public Property dbOwnerInfo() As tDbOwnerInfo
            Get
                ' Returns the same object that was set, so changes made to it after assignment
                ' still go into the request.
                Return Me.dbOwnerInfoField
            End Get
            Set
                Me.dbOwnerInfoField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Only dbID is filled by the search; the element is nillable.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tDbOwnerInfo
        
        ''' <summary>
        ''' The only criterion this type carries; because it is nillable, Nothing is sent as a nil
        ''' dbID element, so the element is always present.
        ''' </summary>
        Private dbIDField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dbID() As String
            Get
                Return Me.dbIDField
            End Get
            Set
                ' No trimming or format check is made; the ID goes out exactly as assigned.
                Me.dbIDField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tFindDBOuput
        
        ''' <summary>
        ''' Nothing when the reply has no dbResults element, so check that it is set before reading
        ''' it.
        ''' </summary>
        Private dbResultsField As tDbOwnersArray
        
        ''' <summary>
        ''' Request status, parsed independently of dbResults; tDbReqStatus holds its three text
        ''' parts.
        ''' </summary>
        Private dbStatusField As tDbReqStatus
        
        '''<remarks/>
        Public Property dbResults() As tDbOwnersArray
            Get
                ' Returns the deserialized array wrapper; nothing here filters or sorts its
                ' entries.
                Return Me.dbResultsField
            End Get
            Set
                Me.dbResultsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dbStatus() As tDbReqStatus
            Get
                Return Me.dbStatusField
            End Get
            Set
                Me.dbStatusField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tDbOwnersArray
        
        ''' <summary>
        ''' XmlElementAttribute on an array property flattens it: each repeated dbOwnerInfo element
        ''' inside dbResults becomes one entry, with no extra wrapper element per item.
        ''' </summary>
        Private dbOwnerInfoField() As tDbOwnerInfoExt
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("dbOwnerInfo")>  _
        Public Property dbOwnerInfo() As tDbOwnerInfoExt()
            Get
                ' Returns the array itself, so changing its entries alters this reply object.
                Return Me.dbOwnerInfoField
            End Get
            Set
                ' Replaces the whole array; new entries are not merged with those already held.
                Me.dbOwnerInfoField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One found data box. dbType is read by its enum name and by its ordinal.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tDbOwnerInfoExt
        
        ''' <summary>
        ''' Nillable like the other fields here, so a nil dbID in the reply reads back as Nothing
        ''' rather than an empty string.
        ''' </summary>
        Private dbIDField As String
        
        ''' <summary>
        ''' Nullable, so an absent or nil dbType gives Nothing instead of the enum's first member;
        ''' check HasValue before using its name or ordinal.
        ''' </summary>
        Private dbTypeField As System.Nullable(Of tDbType)
        
        Private icField As String
        
        ''' <summary>
        ''' Name parts arrive as separate elements; joining them into one display name is left to
        ''' callers.
        ''' </summary>
        Private pnFirstNameField As String
        
        Private pnLastNameField As String
        
        Private firmNameField As String
        
        ''' <summary>
        ''' DataType date sends only the year, month and day, so a time part set here is dropped
        ''' from the request, and a value read back has a zero time of day.
        ''' </summary>
        Private biDateField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' Address parts are kept as separate text elements, not as one line.
        ''' </summary>
        Private adCityField As String
        
        Private adStreetField As String
        
        ''' <summary>
        ''' The two house numbers are separate strings, so a number with letters or a slash fits
        ''' either of them.
        ''' </summary>
        Private adNumberInStreetField As String
        
        Private adNumberInMunicipalityField As String
        
        ''' <summary>
        ''' The ZIP code is text, so any leading zero is kept.
        ''' </summary>
        Private adZipCodeField As String
        
        ''' <summary>
        ''' Like every element of this type, a Nothing value here is written as a nil element.
        ''' </summary>
        Private adStateField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dbID() As String
            Get
                Return Me.dbIDField
            End Get
            Set
                Me.dbIDField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dbType() As System.Nullable(Of tDbType)
            Get
                Return Me.dbTypeField
            End Get
            Set
                ' Assigning Nothing clears the value, and HasValue then reads False.
                Me.dbTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property ic() As String
            Get
                Return Me.icField
            End Get
            Set
                Me.icField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property pnFirstName() As String
            Get
                Return Me.pnFirstNameField
            End Get
            Set
                Me.pnFirstNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property pnLastName() As String
            Get
                Return Me.pnLastNameField
            End Get
            Set
                Me.pnLastNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property firmName() As String
            Get
                Return Me.firmNameField
            End Get
            Set
                Me.firmNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date", IsNullable:=true)>  _
        Public Property biDate() As System.Nullable(Of Date)
            Get
                Return Me.biDateField
            End Get
            Set
                ' The setter keeps any time part in memory; only serialization cuts the value down
                ' to the date.
                Me.biDateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property adCity() As String
            Get
                ' Each address element is read and written on its own; a missing one does not
                ' affect the others.
                Return Me.adCityField
            End Get
            Set
                Me.adCityField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property adStreet() As String
            Get
                Return Me.adStreetField
            End Get
            Set
                Me.adStreetField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property adNumberInStreet() As String
            Get
                Return Me.adNumberInStreetField
            End Get
            Set
                Me.adNumberInStreetField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property adNumberInMunicipality() As String
            Get
                Return Me.adNumberInMunicipalityField
            End Get
            Set
                Me.adNumberInMunicipalityField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property adZipCode() As String
            Get
                Return Me.adZipCodeField
            End Get
            Set
                Me.adZipCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property adState() As String
            Get
                Return Me.adStateField
            End Get
            Set
                ' Stored exactly as read or set, with no normalisation.
                Me.adStateField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tDbReqStatus
        
        ''' <summary>
        ''' The status code is text, so it must be compared as a string, not as a number.
        ''' </summary>
        Private dbStatusCodeField As String
        
        ''' <summary>
        ''' Readable text that goes with the code.
        ''' </summary>
        Private dbStatusMessageField As String
        
        ''' <summary>
        ''' Reference number of the request as the service reports it, kept as text.
        ''' </summary>
        Private dbStatusRefNumberField As String
        
        '''<remarks/>
        Public Property dbStatusCode() As String
            Get
                Return Me.dbStatusCodeField
            End Get
            Set
                ' None of the three status parts is nillable, so a Nothing value is left out when
                ' written.
                Me.dbStatusCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dbStatusMessage() As String
            Get
                Return Me.dbStatusMessageField
            End Get
            Set
                Me.dbStatusMessageField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dbStatusRefNumber() As String
            Get
                Return Me.dbStatusRefNumberField
            End Get
            Set
                Me.dbStatusRefNumberField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class FindDataBoxCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results from the completion callback; element 0 holds the tFindDBOuput.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Built by DataBoxSearch's completion callback from the InvokeCompletedEventArgs of the
        ''' finished call.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tFindDBOuput
            Get
                ' Throws a TargetInvocationException wrapping Error when the call failed, or an
                ' InvalidOperationException when it was cancelled, so a handler never reads a
                ' result of a failed or cancelled call.
                Me.RaiseExceptionIfNecessary
                ' The cast succeeds only when element 0 is a tFindDBOuput or Nothing; anything
                ' else throws InvalidCastException.
                Return CType(Me.results(0),tFindDBOuput)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckDataBoxCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the results array but, unlike FindDataBoxCompletedEventArgs, offers no Result
        ''' property; a handler can read only Error, Cancelled and UserState.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Same constructor as the other arguments classes: the results are kept and the rest is
        ''' passed to AsyncCompletedEventArgs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DTInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' No typed accessor; the array stays private to this instance.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the array reference itself, not a copy.
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DataBoxCreditInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results of the call, reachable only inside this class.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class keeps Error, Cancelled and UserState for the handler.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class FindDataBox2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Kept as given, with no check for Nothing or for its length.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Passing cancelled as True makes Cancelled read True, and RaiseExceptionIfNecessary
            ' would then throw InvalidOperationException.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class FindPersonalDataBoxCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results of the call, with no accessor outside this class.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' No validation is done; an empty or Nothing array is stored as given.
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetConstantsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results of the call; this class reads none of them.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDataBoxActivityStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Results of the call, kept private as in the other classes that have no Result property.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend: only code of this assembly can create these arguments.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDataBoxListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Private results: a handler of this call sees only Error, Cancelled and UserState.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ISDSSearch2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The error is stored by the base class, and the handler sees it through Error.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ISDSSearch3CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Stores the results without checks, like every arguments class in this file.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PDZInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results of the call, private to this class.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Constructor pattern shared by all arguments classes in this file.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PDZSendInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Last arguments class here; it too keeps its results without exposing them.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Keeps the array reference itself, so later changes by the creator show through.
            Me.results = results
        End Sub
    End Class
    
End Namespace
