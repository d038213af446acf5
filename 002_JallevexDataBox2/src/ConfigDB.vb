' Holds the database connection settings, loads and saves them as an XML file with encrypted
' credentials, and builds a connection pool from them on demand. LoadDBConfig reads the root
' element and takes Server, DB and WinAuth when they are present. It then Base64-decodes
' Credentials, decrypts it through Fncs and splits it into User and Pwd; StoreDBConfig writes the
' same layout in reverse. PoolDS creates the pool on first access from the parameters cached by
' GetConnectionPoolDSParams, so the settings must be filled in before then, and later changes do
' not reach an existing pool.
Imports DataConnector.DataConnector
Imports System.Xml.Linq
Imports System.Text

Public Class ConfigDB
    ''' <summary>
    ''' Cached pool parameters, built once from the property values present at the first PoolDS
    ''' access.
    ''' </summary>
    Private _cpp As ConnectionPoolParams

    ''' <summary>
    ''' Engine
    ''' </summary>
    Private _dbEngine As Engine = New Engine

    ''' <summary>
    ''' Inicializace pooly připojení SQL.
    ''' </summary>
    Private _dbPoolDS As ConnectionPool

    ''' <summary>
    ''' Konfigurace databáze.
    ''' </summary>
    Friend Property StorageType As StorageTypeEnum

    ''' <summary>
    ''' Konfigurace databáze.
    ''' </summary>
    Friend Property Server As String

    ''' <summary>
    ''' Konfigurace databáze.
    ''' </summary>
    Friend Property DB As String

    Friend Property WinAuth As Boolean

    ''' <summary>
    ''' Konfigurace databáze.
    ''' </summary>
    Friend Property User As String

    ''' <summary>
    ''' Konfigurace databáze.
    ''' </summary>
    Friend Property Pwd As String

    Friend ReadOnly Property PoolDS As ConnectionPool
        Get
            If _dbPoolDS Is Nothing Then
                _dbPoolDS = _dbEngine.ConnectionPools.Create(GetConnectionPoolDSParams())
                ' The pool is created once per ConfigDB instance and also becomes the engine's
                ' default pool.
                _dbPoolDS.SetAsDefaultPool()
            End If

            Return _dbPoolDS
        End Get
    End Property

    Private Function GetConnectionPoolDSParams() As ConnectionPoolParams
        If _cpp Is Nothing Then
            _cpp = New ConnectionPoolParams("ds", Server, DB, WinAuth, User, Pwd, 10, "Czech", "Info", 5, True, 3, 5)
        End If

        Return _cpp
    End Function

    Public Shared Function LoadDBConfig(filename As String) As ConfigDB
        ' A missing file yields Nothing rather than an exception, so callers must check the
        ' result.
        If Not System.IO.File.Exists(filename) Then
            Return Nothing
        End If

        Dim config As New ConfigDB
        Dim ele As XElement
        Dim xdoc As XDocument = XDocument.Load(filename)
        Dim el As XElement = xdoc.Element("JallevexDS.Config")
        ele = el.Element("Server")
        If ele IsNot Nothing Then config.Server = ele.Value
        ele = el.Element("DB")
        If ele IsNot Nothing Then config.DB = ele.Value
        ele = el.Element("WinAuth")
        If ele IsNot Nothing Then config.WinAuth = CBool(ele.Value)
        ' Unlike the optional elements above, Credentials must be present, because its Value is
        ' read directly.
        ele = el.Element("Credentials")
        Dim cred As Byte() = Convert.FromBase64String(ele.Value)
        Dim msPlain As System.IO.MemoryStream = Fncs.DataDecrypt(cred)
        Dim str As String = Encoding.UTF8.GetString(msPlain.ToArray)
        ' The stored text has the form user|||pwd|||, so "sa|||x|||" splits into {"sa", "x", ""};
        ' a user or password that contains ||| would shift the fields.
        Dim arr As String() = Split(str, "|||")
        config.User = arr(0)
        config.Pwd = arr(1)
        Return config
    End Function

    Public Function GetArray() As Array
        Return {Server, DB, WinAuth, User, Pwd}
    End Function

    ''' <summary>
    ''' Always returns True, and the value comes back as Object because no return type is declared.
    ''' </summary>
    Public Shared Function StoreDBConfig(server As String, db As String, winAuth As Boolean, user As String, pwd As String)
        Dim xdoc As New XDocument
        Dim el As New XElement("JallevexDS.Config")
        xdoc.Add(el)
        el.Add(New XElement("Server", server))
        el.Add(New XElement("DB", db))
        el.Add(New XElement("WinAuth", winAuth))
        Dim str As String = user + "|||" + pwd + "|||"
        Dim cred As Byte() = Encoding.UTF8.GetBytes(str)
        Dim msEncrypt As System.IO.MemoryStream = Fncs.DataEncrypt(cred, 0, cred.Length, Nothing)
        el.Add(New XElement("Credentials", Convert.ToBase64String(msEncrypt.ToArray)))
        ' Always writes JallevexDS.config in the application base directory, whatever file
        ' name LoadDBConfig was given.
        xdoc.Save(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JallevexDS.config"))
        Return True
    End Function

End Class
