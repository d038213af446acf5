''' <summary>
''' Core holds database connection settings, built either from separate arguments or from a ready
''' ConfigDB, and LoadConfig uses them through a DatabaseConnector to load the Config that the
''' Config property then returns. Fncs is a set of shared helpers. DataEncrypt and DataDecrypt pass
''' bytes through TripleDES with one fixed key and IV, and Compress and Decompress wrap GZip. Two
''' serializers turn state-change dictionaries and service event arrays into semicolon-separated
''' strings.
''' </summary>
Public Class Core

    ''' <summary>
    ''' Stays Nothing until LoadConfig succeeds, so the Config property returns Nothing before that.
    ''' </summary>
    Private _config As Config
    Private _configDB As ConfigDB

    ''' <summary>
    ''' Only copies the connection parameters into a new ConfigDB; no connection is opened until
    ''' LoadConfig runs.
    ''' </summary>
    Public Sub New(ByVal storageType As StorageTypeEnum, ByVal server As String, ByVal db As String,
                   ByVal winAuth As Boolean, ByVal user As String, ByVal pwd As String)
        _configDB = New ConfigDB
        _configDB.StorageType = storageType
        _configDB.Server = server
        _configDB.DB = db
        _configDB.WinAuth = winAuth
        _configDB.User = user
        _configDB.Pwd = pwd

    End Sub
    Public Sub New(ByVal configDb As ConfigDB)
        _configDB = configDb
    End Sub

    Public ReadOnly Property Config() As Config
        Get
            Return _config
        End Get
    End Property

    Friend ReadOnly Property ConfigDB() As ConfigDB
        Get
            Return _configDB
        End Get
    End Property

    ''' <summary>
    ''' A connect failure comes back through the ByRef ex rather than as a throw, so loading is
    ''' attempted only when ex is still Nothing. A load failure is captured into the same variable,
    ''' and either failure closes the connector and is thrown to the caller.
    ''' </summary>
    Public Sub LoadConfig()
        Dim ex As Exception = Nothing
        Dim dbConnector As New DatabaseConnector(Me)
        dbConnector.Connect(ex)
        Try
            If ex Is Nothing Then _config = Config.LoadSettings(dbConnector)
        Catch exLoad As Exception
            ex = exLoad
        End Try
        If ex IsNot Nothing Then
            ' Errors from closing are swallowed so that the connect or load error is the one
            ' thrown.
            Try
                If (dbConnector IsNot Nothing) Then
                    dbConnector.Close()
                    dbConnector = Nothing
                End If
            Catch ex2 As Exception

            End Try
            Throw ex
        End If
    End Sub

End Class

Public Class Fncs
    ''' <summary>
    ''' The 24-byte key and 8-byte IV are shared by DataEncrypt and DataDecrypt, so data can only be
    ''' decrypted with these same arrays.
    ''' </summary>
    Private Shared tdesKey() As Byte = New Byte() {&H1, &H2, &H3, &H4, &H5, &H6, &H7, &H8, &H9, &HA, &HB, &HC, &HD, &HE, &HF, &H10, &H11, &H12, &H13, &H14, &H15, &H16, &H17, &H18}
    Private Shared tdesIV() As Byte = New Byte() {&H1, &H2, &H3, &H4, &H5, &H6, &H7, &H8}
    ''' <summary>
    ''' Used only by DataDecrypt; DataEncrypt declares its own local provider of the same type.
    ''' </summary>
    Private Shared tdes As New System.Security.Cryptography.TripleDESCryptoServiceProvider

    ''' <summary>
    ''' The argument must hold a Byte array, or the cast fails. Closing the decrypting stream
    ''' flushes the final block and strips the padding. The plaintext comes back in a new
    ''' MemoryStream positioned at zero.
    ''' </summary>
    Public Shared Function DataDecrypt(ByVal inStream As Array) As IO.MemoryStream

        Dim memStr As New IO.MemoryStream
        Dim cryptoStr As New Security.Cryptography.CryptoStream(memStr, tdes.CreateDecryptor(tdesKey, tdesIV), Security.Cryptography.CryptoStreamMode.Write)

        cryptoStr.Write(CType(inStream, Byte()), 0, inStream.Length)

        cryptoStr.Close()
        cryptoStr = Nothing
        DataDecrypt = New IO.MemoryStream(memStr.ToArray)
        memStr.Close()
        memStr = Nothing
    End Function

    ''' <summary>
    ''' FlushFinalBlock adds padding before newLen is read, so newLen is the ciphertext length, a
    ''' multiple of 8. With the default PKCS7 padding, 10 input bytes give 16 and 16 input bytes
    ''' give 24.
    ''' </summary>
    Public Shared Function DataEncrypt(ByVal data() As Byte, ByVal offset As Integer, ByVal len As Integer, ByRef newLen As Integer) As IO.MemoryStream
        Dim tdes As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Dim memStr As New IO.MemoryStream
        Dim cryptoStr As New Security.Cryptography.CryptoStream(memStr, tdes.CreateEncryptor(tdesKey, tdesIV), Security.Cryptography.CryptoStreamMode.Write)
        cryptoStr.Write(data, offset, len)
        cryptoStr.FlushFinalBlock()
        newLen = memStr.Length

        cryptoStr.Close()
        DataEncrypt = New IO.MemoryStream(memStr.ToArray)
        memStr = Nothing
    End Function
    ''' <summary>
    ''' The flag starts False and turns True after the first entry, so every entry except the first
    ''' is preceded by ";". Each entry is the trimmed key followed directly by its value: {"A ":3,
    ''' "B":10} gives "A3;B0". An empty dictionary gives "".
    ''' </summary>
    Friend Shared Function GetSerializedStringFromStateChangesRecords(ByVal list As Dictionary(Of String, Integer)) As String
        Dim sb As New Text.StringBuilder
        Dim isFirst As Boolean
        Dim v As Integer

        For Each k As KeyValuePair(Of String, Integer) In list
            If Not isFirst Then
                isFirst = True
            Else
                sb.Append(";")
            End If

            v = k.Value
            If (v = 10) Then v = 0

            sb.Append(k.Key.Trim).Append(v)
        Next

        Return sb.ToString
    End Function
    ''' <summary>
    ''' Returns Nothing for a missing array, a missing event list or an empty one. Otherwise each
    ''' event becomes "description|yyyyMMdd HH:mm:ss.fff", and entries are joined by ";". An event
    ''' without a time gives "description|".
    ''' </summary>
    Friend Shared Function GetSerializedEvents(ByVal arr As Services.ISDSServices.WSDM_Info.tEventsArray) As String
        Dim sb As New Text.StringBuilder
        Dim isFirst As Boolean
        Dim st As String
        Dim dt As DateTime

        If arr Is Nothing Then
            Return Nothing
        ElseIf arr.dmEvent Is Nothing Then
            Return Nothing
        ElseIf arr.dmEvent.Length < 1 Then
            Return Nothing
        End If

        For Each ev As Services.ISDSServices.WSDM_Info.tEvent In arr.dmEvent
            If isFirst Then
                sb.Append(";")
            Else
                isFirst = True
            End If

            If ev.dmEventTime Is Nothing Then
                st = ""
            Else
                dt = ev.dmEventTime.Value
                st = dt.Year & Format(dt.Month, "00") & Format(dt.Day, "00") & " " &
                            Format(dt.Hour, "00") & ":" & Format(dt.Minute, "00") & ":" &
                            Format(dt.Second, "00") & "." & Format(dt.Millisecond, "000")
            End If

            sb.Append(ev.dmEventDescr).Append("|").Append(st)
        Next

        Return sb.ToString
    End Function

    Public Shared Function Compress(ByVal data() As Byte, ByVal offset As Integer, ByVal len As Integer) As Byte()
        Dim mms As New IO.MemoryStream
        ' leaveOpen is True so the memory stream stays readable after the GZip stream is closed.
        Dim gzs As New IO.Compression.GZipStream(mms, IO.Compression.CompressionMode.Compress, True)

        gzs.Write(data, offset, len)
        gzs.Flush()
        ' Closing writes the final compressed block and the GZip trailer; ToArray must come after
        ' it, or the output is incomplete.
        gzs.Close()
        gzs = Nothing

        Compress = mms.ToArray()
        mms = Nothing
    End Function

    ''' <summary>
    ''' deflatedLen is the expected decompressed size and sets the buffer size. The loop repeats
    ''' Read because one call can return fewer bytes than asked: for 1000 expected bytes, a first
    ''' read of 512 leaves 488 for the next pass. It stops early at end of stream, leaving the rest
    ''' of the buffer as zeros, and output beyond deflatedLen is never read.
    ''' </summary>
    Friend Shared Function Decompress(ByVal data() As Byte, ByVal offset As Integer, ByVal len As Integer, ByVal deflatedLen As Integer) As Byte()
        Dim ms As New IO.MemoryStream(data, offset, len)
        ' The upper bound is deflatedLen - 1, so the array holds exactly deflatedLen bytes; a
        ' deflatedLen of 0 gives an empty array.
        Dim outByte(deflatedLen - 1) As Byte
        Dim decLen As Integer

        Dim gzs As New IO.Compression.GZipStream(ms, IO.Compression.CompressionMode.Decompress, True)
        decLen = gzs.Read(outByte, 0, deflatedLen)
        Do While decLen < deflatedLen
            Dim n As Integer = gzs.Read(outByte, decLen, deflatedLen - decLen)
            If n = 0 Then Exit Do
            decLen += n
        Loop
        gzs.Close()
        gzs = Nothing
        ms.Close()
        ms = Nothing
        Return outByte
    End Function
End Class
