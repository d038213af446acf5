Namespace My
    ''' <summary>
    ''' Start of the main program: it reads JallevexDS.config beside the program, creates the one
    ''' Core (DataBoxInstance), loads its configuration and opens frmMain.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            ' Mono's HttpWebRequest awaits without ConfigureAwait(False): with the WinForms context, a synchronous WCF call on the UI thread can wait on itself until it times out
            Global.System.Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = False
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Jallevex.DataBox2.MultiBox.frmMain
        End Sub

        Private Sub MyApplication_Startup(sender As Object, e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            e.Cancel = Not StartCore(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JallevexDS.config"))
        End Sub

    End Class
End Namespace

''' <summary>
''' The program's one Core, which the windows and the operations work with.
''' </summary>
Public Module Program

    Public DataBoxInstance As Core

    ''' <summary>
    ''' Creates DataBoxInstance from the configuration file and loads the settings and accounts.
    ''' Returns False, after telling the user, when there is no file; a failed load is shown and
    ''' the program goes on.
    ''' </summary>
    Public Function StartCore(ByVal configPath As String) As Boolean
        Dim cdb As ConfigDB = ConfigDB.LoadDBConfig(configPath)
        If cdb Is Nothing Then
            MsgBox("Soubor JallevexDS.config nebyl nalezen." & vbNewLine & "Spusťte nejprve nastavení JallevexCalraDorConfigurationToo.exe.", MsgBoxStyle.Exclamation, "Jallevex DS")
            Return False
        End If
        DataBoxInstance = New Core(cdb)
        Try
            DataBoxInstance.LoadConfig()
        Catch ex As Exception
            MsgBox("Načtení konfigurace selhalo." & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Jallevex DS")
        End Try
        Return True
    End Function

End Module
