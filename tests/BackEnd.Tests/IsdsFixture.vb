' Starts the ISDS stand-in (bin/ISDS.exe) on a free loopback port with a temporary copy of
' stubs/ISDS/sample-state.xml, and hands out Connectors for the sample users.
Public Class IsdsFixture
    Implements IDisposable

    ''' <summary>
    ''' The sample box ids. Connect picks the user from these.
    ''' </summary>
    Public Const FoBox As String = "fo2ab7c"
    Public Const PoBox As String = "po5xk3d"

    ''' <summary>
    ''' The server process, killed in Dispose if it is still running.
    ''' </summary>
    Private ReadOnly _process As Diagnostics.Process
    ''' <summary>
    ''' A temporary copy of the sample state, so the server's changes never reach the file in the
    ''' repository.
    ''' </summary>
    Private ReadOnly _stateFile As String
    Public ReadOnly Property BaseUrl As String

    ''' <summary>
    ''' Walks up from the test output folder to the folder holding BackEnd.sln, then finds the stubs
    ''' and bin folders from there.
    ''' </summary>
    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(root, "BackEnd.sln"))
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        _stateFile = IO.Path.GetTempFileName()
        ' GetTempFileName has already created an empty file, so the copy must overwrite it.
        IO.File.Copy(IO.Path.Combine(root, "stubs", "ISDS", "sample-state.xml"), _stateFile, True)
        ' Binding to port 0 and stopping at once gives a port that was free a moment before. The
        ' server then binds it itself.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim exe As String = IO.Path.Combine(root, "bin", "ISDS.exe")
        ' Under Mono the exe is started through "mono" with its path as the first argument.
        Dim onMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
        ' The arguments are the port, then the quoted state file path.
        Dim psi As New Diagnostics.ProcessStartInfo(If(onMono, "mono", exe), If(onMono, """" & exe & """ ", "") & port & " """ & _stateFile & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True}
        _process = Diagnostics.Process.Start(psi)
        ' The first stdout line must start with "ISDS listening" before BaseUrl is set. Any other
        ' line, or end of output, throws.
        Dim line As String = _process.StandardOutput.ReadLine()
        If line Is Nothing OrElse Not line.StartsWith("ISDS listening") Then Throw New InvalidOperationException("ISDS stand-in did not start: " & line)
        BaseUrl = "http://127.0.0.1:" & port
    End Sub

    ''' <summary>A Connector for the user of the natural person's box (FO) or the company's box (PO).</summary>
    Public Function Connect(box As String) As Jallevex.DataBox2.Services.Connector
        ' The FO box gets its own user, and any other box id gets the PO user.
        If box = FoBox Then Return New Jallevex.DataBox2.Services.Connector(New Account With {.WS = BaseUrl, .Credentials = New Net.NetworkCredential("jnovak01", "Heslo-FO-2031")})
        Return New Jallevex.DataBox2.Services.Connector(New Account With {.WS = BaseUrl, .Credentials = New Net.NetworkCredential("stavby01", "Heslo-PO-2030")})
    End Function

    ''' <summary>Sends a message with one text file through Operations_CreateMessage; returns its id.</summary>
    Public Function Send(fromBox As String, toBox As String, annotation As String, content As String) As String
        ' One main text file whose content is the UTF-8 bytes of the string.
        Dim input As New Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations.tMessageCreateInput With {
            .dmEnvelope = New Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations.tMessageCreateInputDmEnvelope With {.dbIDRecipient = toBox, .dmAnnotation = annotation},
            .dmFiles = {New Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations.tFilesArrayDmFile With {.dmFileDescr = "text.txt", .dmMimeType = "text/plain",
                        .dmFileMetaType = Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations.tFilesArrayDmFileDmFileMetaType.main, .Item = Text.Encoding.UTF8.GetBytes(content)}}}
        Dim ex As Exception = Nothing
        ' Errors come back through the ByRef exception, which is rethrown so that a failed send
        ' fails the test.
        Dim id As String = Jallevex.DataBox2.Services.Operations.Operations_CreateMessage(Connect(fromBox), input, ex)
        If ex IsNot Nothing Then Throw ex
        Return id
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' WaitForExit runs even after Kill, so the state file is no longer in use when it is
        ' deleted.
        If Not _process.HasExited Then _process.Kill()
        _process.WaitForExit()
        IO.File.Delete(_stateFile)
    End Sub

    ''' <summary>
    ''' Only WS and Credentials can be set. The other members keep their defaults, except a timeout
    ''' of 30000 and the user agent "tests".
    ''' </summary>
    Private Class Account
        Implements Jallevex.DataBox2.Services.IWSConnect
        Public Property WS As String Implements Jallevex.DataBox2.Services.IWSConnect.WS
        Public Property Credentials As Net.NetworkCredential Implements Jallevex.DataBox2.Services.IWSConnect.Credentials
        Public ReadOnly Property Certificate As Security.Cryptography.X509Certificates.X509Certificate Implements Jallevex.DataBox2.Services.IWSConnect.Certificate
        Public ReadOnly Property Proxy As Net.WebProxy Implements Jallevex.DataBox2.Services.IWSConnect.Proxy
        Public ReadOnly Property WSTimeout As Integer = 30000 Implements Jallevex.DataBox2.Services.IWSConnect.WSTimeout
        Public ReadOnly Property UserAgent As String = "tests" Implements Jallevex.DataBox2.Services.IWSConnect.UserAgent
        Public ReadOnly Property DataBoxId As String Implements Jallevex.DataBox2.Services.IWSConnect.DataBoxId
        Public ReadOnly Property Owner As String Implements Jallevex.DataBox2.Services.IWSConnect.Owner
        Public ReadOnly Property TestDS As Boolean Implements Jallevex.DataBox2.Services.IWSConnect.TestDS
        Public ReadOnly Property VODZURL As String Implements Jallevex.DataBox2.Services.IWSConnect.VODZURL
        Public ReadOnly Property AutomatickyStahovatVODZ As Boolean Implements Jallevex.DataBox2.Services.IWSConnect.AutomatickyStahovatVODZ
        Public ReadOnly Property OdesilatVODZ As Boolean Implements Jallevex.DataBox2.Services.IWSConnect.OdesilatVODZ
        Public ReadOnly Property LimitProObycejneZpravy As Long Implements Jallevex.DataBox2.Services.IWSConnect.LimitProObycejneZpravy
    End Class
End Class
