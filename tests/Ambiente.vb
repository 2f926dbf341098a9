' Tests run one at a time: they share the forms' message loop, the registry and the module's globals.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test's surroundings: a Mono registry of the test process whose Uninstall key points at an
''' installation folder emptied for each test, and on request the SQL Server stand-in on a fresh
''' copy of the sample database and the update site served from a copy of stubs/web.
''' </summary>
Public Class Ambiente
    Implements IDisposable

    ''' <summary>
    ''' Found once per process by TrovaRadice: the nearest folder above the test binaries that
    ''' contains a stubs folder.
    ''' </summary>
    Public Shared ReadOnly Radice As String = TrovaRadice()
    ''' <summary>
    ''' The process id keeps the registry and installation folders of two test runs in separate
    ''' processes apart.
    ''' </summary>
    Public Shared ReadOnly Temporanea As String = Path.Combine(Path.GetTempPath(), "fenlelix-tests-" & Process.GetCurrentProcess().Id)
    Public Shared ReadOnly CartellaInstallazione As String = Path.Combine(Temporanea, "install")
    ''' <summary>
    ''' Lies beside the test binaries, not under Temporanea, and each new Ambiente deletes it so
    ''' tests can check that no download started.
    ''' </summary>
    Public Shared ReadOnly CartellaDownload As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Download")
    ''' <summary>
    ''' The combo entry the form lists after the profiles; the tests compare against it exactly.
    ''' </summary>
    Public Const Manuale As String = "(Selezione manuale file di configurazione profilo [*.CFG])"

    ''' <summary>
    ''' Zero until AvviaStandIn picks a free port, so Connessione only works after that call.
    ''' </summary>
    Public Porta As Integer
    Public CartellaWeb As String
    ''' <summary>
    ''' Every process Avvia starts, kept so Dispose can stop them before the next test needs the
    ''' same ports.
    ''' </summary>
    Private ReadOnly Processi As New List(Of Process)

    ''' <summary>
    ''' Runs once, before the first use of Ambiente: it writes Mono's file-based registry with one
    ''' Uninstall entry whose InstallLocation is the installation folder, then sets
    ''' MONO_REGISTRY_PATH so this process reads that tree.
    ''' </summary>
    Shared Sub New()
        Dim chiave As String = Path.Combine(Temporanea, "registry/LocalMachine/software/microsoft/windows/currentversion/uninstall/ntsinformaticabusnet1_is1")
        Directory.CreateDirectory(chiave)
        File.WriteAllText(Path.Combine(chiave, "values.xml"), "<values><value name=""InstallLocation"" type=""string"">" & CartellaInstallazione & "/</value><value name=""DisplayName"" type=""string"">Gestionale</value><value name=""DisplayVersion"" type=""string"">1.0</value></values>")
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Temporanea, "registry"))
    End Sub

    ''' <summary>
    ''' Each test starts with an empty installation folder, no download folder, and an AZ1.CFG
    ''' naming port 0 until AvviaStandIn writes the real port.
    ''' </summary>
    Public Sub New()
        If Directory.Exists(CartellaInstallazione) Then Directory.Delete(CartellaInstallazione, True)
        If Directory.Exists(CartellaDownload) Then Directory.Delete(CartellaDownload, True)
        Directory.CreateDirectory(CartellaInstallazione)
        File.WriteAllText(Path.Combine(CartellaInstallazione, "AZ1.CFG"), "Server=127.0.0.1,0" & vbCrLf & "Database=GESTIONALE" & vbCrLf & "Utente=sa" & vbCrLf & "Password=tcbxfxl" & vbCrLf)
    End Sub

    ''' <summary>Starts the SQL Server stand-in and the update site; the profile AZ1 names the stand-in.</summary>
    Public Sub AvviaStandIn()
        ' A new folder per call gives each test its own database file and its own copy of the web
        ' files.
        Dim cartella As String = Path.Combine(Temporanea, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(cartella)
        Dim ascolto As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        ascolto.Start()
        Porta = CType(ascolto.LocalEndpoint, Net.IPEndPoint).Port
        ascolto.Stop()
        Dim sql As String = Path.Combine(Radice, "stubs/SqlServer")
        Avvia("mono", String.Format("""{0}"" {1} ""{2}"" ""{3}"" ""{4}""", Path.Combine(sql, "bin/Debug/net48/SqlServer.exe"), Porta, Path.Combine(cartella, "db.sqlite"), Path.Combine(sql, "schema.sql"), Path.Combine(sql, "sample.sql")), Porta)
        File.WriteAllText(Path.Combine(CartellaInstallazione, "AZ1.CFG"), File.ReadAllText(Path.Combine(CartellaInstallazione, "AZ1.CFG")).Replace("127.0.0.1,0", "127.0.0.1," & Porta))
        ' Tests delete or overwrite files here after the copy; the site serves the parent folder,
        ' so files appear under /aggiornamenti/.
        CartellaWeb = Path.Combine(cartella, "web/aggiornamenti")
        Directory.CreateDirectory(CartellaWeb)
        For Each f As String In Directory.GetFiles(Path.Combine(Radice, "stubs/web/aggiornamenti"))
            File.Copy(f, Path.Combine(CartellaWeb, Path.GetFileName(f)))
        Next
        ' The site's port comes from the same app setting the program reads, so both use one
        ' address; that port is fixed, not free-chosen.
        Dim sito As New Uri(Configuration.ConfigurationManager.AppSettings("IndirizzoAggiornamenti"))
        Avvia("python3", "-m http.server " & sito.Port & " --bind 127.0.0.1 --directory """ & Path.GetDirectoryName(CartellaWeb) & """", sito.Port)
    End Sub

    ''' <summary>
    ''' Registers the process before waiting, so Dispose stops it even on timeout; then tries a TCP
    ''' connect every 100 ms and rethrows the last SocketException after 20 seconds.
    ''' </summary>
    Private Sub Avvia(programma As String, argomenti As String, porta As Integer)
        Processi.Add(Process.Start(New ProcessStartInfo(programma, argomenti) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}))
        Dim limite As Date = Now.AddSeconds(20)
        Do
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", porta)
                    Return
                End Using
            Catch ex As Net.Sockets.SocketException
                If Now > limite Then Throw
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Public Function Connessione() As SqlConnection
        Dim c As New SqlConnection("Data Source=127.0.0.1," & Porta & ";Initial Catalog=GESTIONALE;User ID=sa;Password=x;Pooling=false")
        c.Open()
        Return c
    End Function

    Public Function Leggi(sql As String) As DataTable
        Dim tabella As New DataTable
        Using c As SqlConnection = Connessione(), da As New SqlDataAdapter(sql, c)
            da.Fill(tabella)
        End Using
        Return tabella
    End Function

    ''' <summary>
    ''' Throws when the query returns no rows, because Rows(0) does not exist.
    ''' </summary>
    Public Function Valore(sql As String) As String
        Return CStr(Leggi(sql).Rows(0)(0))
    End Function

    ''' <summary>Calls one of the form's own private procedures.</summary>
    Public Shared Sub Chiama(form As fmDownload, nome As String, ParamArray argomenti() As Object)
        ' Reflection reaches the private instance method; an exception inside it arrives wrapped
        ' in a TargetInvocationException, and an unknown name leaves GetMethod returning Nothing.
        GetType(fmDownload).GetMethod(nome, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, argomenti)
    End Sub

    Private Shared Function TrovaRadice() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(d, "stubs"))
            ' TrimEnd drops a trailing slash first, so GetDirectoryName moves up one folder
            ' instead of only removing the slash.
            d = Path.GetDirectoryName(d.TrimEnd("/"c))
        End While
        Return d
    End Function

    ''' <summary>
    ''' Waiting for each exit frees the ports before the next test starts its own processes.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In Processi
            p.Kill()
            p.WaitForExit()
        Next
    End Sub

End Class

''' <summary>
''' Answers the windows the program opens while a test runs: each message box is recorded and
''' closed with Risposta, fmBrowser is answered with its Prosegui or Annulla button.
''' </summary>
Public Class Risposte
    Implements IDisposable

    ''' <summary>
    ''' Texts of the message boxes in the order they were seen.
    ''' </summary>
    Public ReadOnly Messaggi As New List(Of String)
    ''' <summary>
    ''' Given to every message box, e.g. Yes to accept a confirmation.
    ''' </summary>
    Public Risposta As DialogResult = DialogResult.OK
    ''' <summary>
    ''' True answers fmBrowser with cmdAnnulla instead of cmdProsegui.
    ''' </summary>
    Public Annulla As Boolean
    ''' <summary>
    ''' A form still open on the next tick is skipped, so it is not recorded or answered twice.
    ''' </summary>
    Private ReadOnly Gestiti As New HashSet(Of Form)
    ''' <summary>
    ''' A forms Timer ticks on the UI thread, so it also fires while a modal box runs its own
    ''' message loop.
    ''' </summary>
    Private WithEvents Orologio As New Timer With {.Interval = 100}

    Public Sub New()
        Orologio.Start()
    End Sub

    Private Sub Orologio_Tick(sender As Object, e As EventArgs) Handles Orologio.Tick
        ' A copy is iterated because answering a form closes it and changes OpenForms.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If Gestiti.Contains(f) Then Continue For
            ' Mono's message box is matched by type name, and its text is read from the private
            ' field msgbox_text.
            If f.GetType().Name = "MessageBoxForm" Then
                Gestiti.Add(f)
                Messaggi.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                ' BeginInvoke sets DialogResult after the tick returns; setting it closes the
                ' modal box and returns control to the code that showed it.
                f.BeginInvoke(New MethodInvoker(Sub() f.DialogResult = Risposta))
            ElseIf TypeOf f Is fmBrowser Then
                Gestiti.Add(f)
                Dim pulsante As Button = If(Annulla, CType(f, fmBrowser).cmdAnnulla, CType(f, fmBrowser).cmdProsegui)
                f.BeginInvoke(New MethodInvoker(AddressOf pulsante.PerformClick))
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the timer keeps this instance from answering windows of later tests.
        Orologio.Stop()
        Orologio.Dispose()
    End Sub

End Class
