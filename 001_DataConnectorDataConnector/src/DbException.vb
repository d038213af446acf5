Imports System.Resources

''' <summary>
''' DbException and all classes derived from it wraps underlying and Data Connector exceptions thrown 
''' in system.
''' Data connector logic parses MessageInfo Constructor from 
''' a message code and selects message from resource file based on this code. Moreover, MessageInfo constructor resolves 
''' following info based on format of message code:
''' ccee_xxx_x, where:
''' cc is component initials (TL, BL)
''' ee is four digits event code (5156)
''' xxx is underlying and Data Connector exception code 
''' x is type of message (W: warning, E: error, I: info, L: logic error, X: terminate)
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class DbException
    Inherits Exception

    '- types in 5xxxE[W, L, E, X]
    Private _eventId As Int16, _msgInfo As String
    ''' <summary>
    ''' Stays Critical when the message is unknown or when its type letter is not W, I, L, E, X
    ''' or S.
    ''' </summary>
    Private _type As ExceptionTypeEnum = ExceptionTypeEnum.Critical
    Private _isSystemException As Boolean, _isKnown As Boolean

    ''' <summary>
    ''' errMsg is a resource key, not display text. Message keeps the key and MessageInfo holds
    ''' the looked-up text.
    ''' </summary>
    Public Sub New(errMsg As String)
        MyBase.New(errMsg)
        TranslateMessage(Me, Nothing)
    End Sub

    '- message only
    Public Sub New(errMsg As String, params As String())
        MyBase.New(errMsg)
        TranslateMessage(Me, params)
    End Sub

    '- message from custom exception
    Public Sub New(errMsg As String, params As String(), innerException As Exception)
        MyBase.New(errMsg, innerException)
        TranslateMessage(Me, params)
    End Sub

    ''' <summary>
    ''' Internal message information. Consists of message code and message description from string resource, formatted by 
    ''' combination of resource parts if multiple type formatting is present. 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAllMessages() As String
        ' Adds the message of every nested inner exception, one per line: MessageInfo for a
        ' DbException, Message for any other type.
        Dim sResult As String = MessageInfo
        If InnerException IsNot Nothing Then
            sResult = GetInnerExceptionMessage(InnerException, sResult)
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' Internal message information. Consists of message code and message description from string resource, formatted by 
    ''' combination of resource parts if multiple type formatting is present. 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetInnerExceptionMessage(ByVal ex As Exception, ByVal message As String) As String
        message &= If(TypeOf (ex) Is DbException, vbCrLf & DirectCast(ex, DbException).MessageInfo, vbCrLf & ex.Message)
        If ex.InnerException IsNot Nothing Then
            message = GetInnerExceptionMessage(ex.InnerException, message)
        End If
        Return message
    End Function

    Public Function ShowMessageBox(ByVal title As String, Optional ByVal buttons As MsgBoxStyle = vbOKOnly) As MsgBoxResult
        Dim msgType As MsgBoxStyle
        ' Security, and any other unmatched type, shows the Question icon.
        Select Case _type
            Case ExceptionTypeEnum.Info
                msgType = MsgBoxStyle.Information
            Case ExceptionTypeEnum.Warning
                msgType = MsgBoxStyle.Exclamation
            Case ExceptionTypeEnum.Critical, ExceptionTypeEnum.LogicError, ExceptionTypeEnum.FatalAndStop
                msgType = MsgBoxStyle.Critical
            Case Else
                msgType = MsgBoxStyle.Question
        End Select
        ' The icon is combined with the caller's buttons by Or.
        Return MsgBox(GetAllMessages(), buttons Or msgType, title)
    End Function

    Private Sub TranslateMessage(ByVal ex As DbException, ByVal params As String())
        '- get resource value by message code
        Dim sourceMsg As String = My.Resources.Resources.ResourceManager.GetString(ex.Message)
        '- source message not found
        If sourceMsg Is Nothing Then
            ' Params are not applied to this text, and EventId stays 0.
            sourceMsg = "MESSAGE NOT FOUND" & " [" & ex.Message & "]"
            '- mark as not known source message
            _isKnown = False
        Else
            '- get whole message code
            Dim fullMsgCode As String = Split(ex.Message, "_")(0)
            ' The code must be 8 characters long: 2 prefix characters, 5 for the event id and
            ' 1 type letter. For example, "AB12345W" gives EventId 12345 and type Warning.
            If fullMsgCode.Length <> 8 Then
                '- not recognized MSG_CODE in event log
                _eventId = -1
                '- set default type as critical error
                _type = ExceptionTypeEnum.Critical
                _isSystemException = False
            Else
                ' CShort throws InvalidCastException when these five characters are not a
                ' number, and OverflowException above 32767.
                _eventId = CShort(fullMsgCode.Substring(2, 5))
                Dim lTypeSys As String = fullMsgCode.Substring(0, 2)
                Dim sTyp As String = fullMsgCode.Substring(7, 1)
                Select Case sTyp
                    Case "W" : _type = ExceptionTypeEnum.Warning
                    Case "I" : _type = ExceptionTypeEnum.Info
                    Case "L" : _type = ExceptionTypeEnum.LogicError
                    Case "E" : _type = ExceptionTypeEnum.Critical
                    Case "X" : _type = ExceptionTypeEnum.FatalAndStop
                    Case "S" : _type = ExceptionTypeEnum.Security
                End Select
                ' Only the prefix "SE" marks a system exception.
                If lTypeSys = "SE" Then _isSystemException = True
            End If
            '- mark as known source message
            _isKnown = True
            ' Each {i} placeholder is replaced by params(i), and a null param is inserted as
            ' an empty string. For example, "Table {0}" with {"X"} gives "Table X".
            If params IsNot Nothing AndAlso params.Length > 0 Then
                For i As Integer = 0 To params.Length - 1
                    Dim sParam As String = params(i)
                    sParam = If(sParam <> Nothing, sParam, "")
                    sourceMsg = sourceMsg.Replace("{" & i & "}", sParam)
                Next
            End If
        End If
        '- assign message
        _msgInfo = sourceMsg
    End Sub

    Public ReadOnly Property EventId As Integer
        Get
            Return _eventId
        End Get
    End Property
    Public ReadOnly Property Type As ExceptionTypeEnum
        Get
            Return _type
        End Get
    End Property
    Public ReadOnly Property MessageInfo As String
        Get
            Return _msgInfo
        End Get
    End Property
    Public ReadOnly Property IsKnown As Boolean
        Get
            Return _isKnown
        End Get
    End Property
    Public ReadOnly Property IsSystemException As Boolean
        Get
            Return _isSystemException
        End Get
    End Property
End Class
