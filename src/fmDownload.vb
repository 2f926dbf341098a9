Imports System.IO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class fmDownload
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Length that the server reports for the file ScaricaFile is downloading, set once per call.
    ''' WebResponse.ContentLength is -1 when the length is not known, and the progress update skips
    ''' that case.
    ''' </summary>
    Public DimensioniFile As Long
    ''' <summary>
    ''' Bytes written so far for the current download. ScaricaFile resets it to 0 on each call and
    ''' compares it with DimensioniFile to get a percentage.
    ''' </summary>
    Public DimensioniFileAttualiFile As Long
    ''' <summary>
    ''' Path of the last file that ScaricaFile finished writing. The click handler reads the package
    ''' list from it right after downloading pacchetti.txt.
    ''' </summary>
    Public PathFileScaricato As String
    Public InterrompiProcesso As Boolean

    Private strFileToOffusc As String
    Private strFileToDeoffusc As String
    Private strOutputOffusc As String
    Private strOutputDeoffusc As String

    Private fsInput As FileStream
    Private fsOutput As FileStream

    ''' <summary>
    ''' Package entries parsed from pacchetti.txt, in file order. They are rebuilt on each click, so
    ''' step 1 (download) and step 2 (write) walk the same list.
    ''' </summary>
    Private Pacchetti() As ArrayPacchetti
    ''' <summary>
    ''' Folder of the selected profile. The click handler sets it before anything is downloaded, and
    ''' step 2 writes every component into it.
    ''' </summary>
    Private strCartellaInstallazione As String

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub cmdEsci_Click(sender As Object, e As EventArgs) Handles cmdEsci.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Avvia Download: step 1 downloads the packages listed in pacchetti.txt from the update site,
    ''' step 2, once fmBrowser lets it go on, writes them into the profile's installation folder and
    ''' runs the database procedures on the profile's server.
    ''' </summary>
    Private Sub cmdScaricaFile_Click(sender As Object, e As EventArgs) Handles cmdScaricaFile.Click

        Dim strItem As String
        Dim strProfilo As String
        Dim strFileCfg As String
        Dim intUguale As Integer
        ' These four start as Nothing so the check after reading the .CFG can tell a missing key
        ' from an empty value. A line "SERVER=" gives "", which counts as present.
        Dim strServer As String = Nothing
        Dim strDatabase As String = Nothing
        Dim strUtente As String = Nothing
        Dim strPassword As String = Nothing
        Dim strUrl As String
        Dim strPwdPacchetti As String
        Dim campi() As String
        Dim strDestinazione As String

        Try
            ' The Finally block restores the arrow cursor, so every Exit Sub inside this Try also
            ' puts it back.
            Cursor = Cursors.WaitCursor
            strFileLog = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FenleLix.log")
            ' The abnormal-end flag and the count of completed downloads are reset each run; the
            ' count is logged after step 1.
            bVarSemaforoDownloadTerminatoAnomalo = False
            nVarNumeroLocaleFileDownload = 0
            AggiungiLogFile(strFileLog, Now() & " : Avvio aggiornamento, sistema operativo: " & Return_SO() & ", processo a 64 bit: " & IsWin64Bit())

            ' SelectedIndex is -1 when Load found no profile and the user picked nothing.
            If ComboProfili.SelectedIndex < 0 Then
                MessageBox.Show("ATTENZIONE!!!, nessun profilo selezionato, selezionare il profilo da aggiornare.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Load adds the manual entry after all detected profiles, so the last index always
            ' means "choose a .CFG by hand".
            If ComboProfili.SelectedIndex = ComboProfili.Items.Count - 1 Then
                ' Manual entry: the profile is the chosen .CFG file's name, the folder is its folder.
                OpenFileDialog.Filter = "File di configurazione profilo (*.CFG)|*.CFG;*.cfg"
                OpenFileDialog.FileName = ""
                If OpenFileDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
                strFileCfg = OpenFileDialog.FileName
                strProfilo = Path.GetFileNameWithoutExtension(OpenFileDialog.FileName)
                strCartellaInstallazione = Path.GetDirectoryName(OpenFileDialog.FileName)
            Else
                ' Item form: "PROFILO [name - Rel: x], {folder}".
                strItem = ComboProfili.Items.Item(ComboProfili.SelectedIndex).ToString
                ' Example: for "AZ1 [X], {C:\P}" the "[" is at 5, so Mid(1, 4) trimmed gives
                ' "AZ1". The "{" is at 10 and the "}" at 15, so Mid(s, 11, 15 - 10 - 1 = 4) gives
                ' "C:\P".
                strProfilo = Trim(Mid(strItem, 1, InStr(strItem, "[") - 1))
                strCartellaInstallazione = Mid(strItem, InStr(strItem, "{") + 1, InStrRev(strItem, "}") - InStr(strItem, "{") - 1)
                ' The profile's file as Load found it: its extension is .CFG in any case.
                strFileCfg = Path.Combine(strCartellaInstallazione, strProfilo & ".CFG")
                ' The pattern "AZ1.*" lists every extension. The last .CFG match in any case
                ' replaces the default path; with no match, the default path stays and the
                ' existence check below reports it.
                For Each strFile As String In Directory.GetFiles(strCartellaInstallazione, strProfilo & ".*")
                    If UCase(Path.GetExtension(strFile)) = ".CFG" Then strFileCfg = strFile
                Next
            End If
            AggiungiLogFile(strFileLog, Now() & " : Profilo: " & strProfilo & ", cartella di installazione: " & strCartellaInstallazione)

            ' The profile's .CFG holds Key=Value lines; the password is stored encoded.
            If Not File.Exists(strFileCfg) Then
                MessageBox.Show("ATTENZIONE!!!, file di configurazione del profilo non trovato: " & strFileCfg, "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
                AggiungiLogFile(strFileLog, Now() & " : File di configurazione del profilo non trovato: " & strFileCfg)
                Exit Sub
            End If
            ' Each line is split at its first "=", so a value may itself contain "=". Lines
            ' without "=" are ignored, and a key repeated later overwrites the earlier value.
            For Each strRiga As String In File.ReadAllLines(strFileCfg)
                intUguale = InStr(strRiga, "=")
                If intUguale > 0 Then
                    Select Case UCase(Trim(Mid(strRiga, 1, intUguale - 1)))
                        Case "SERVER" : strServer = Trim(Mid(strRiga, intUguale + 1))
                        Case "DATABASE" : strDatabase = Trim(Mid(strRiga, intUguale + 1))
                        Case "UTENTE" : strUtente = Trim(Mid(strRiga, intUguale + 1))
                        ' The password alone is not trimmed: its characters after "=" are passed
                        ' to Decodifica exactly as stored.
                        Case "PASSWORD" : strPassword = Mid(strRiga, intUguale + 1)
                    End Select
                End If
            Next
            ' Only an absent key stops here; a key with an empty value passes.
            If strServer Is Nothing Or strDatabase Is Nothing Or strUtente Is Nothing Or strPassword Is Nothing Then
                MessageBox.Show("ATTENZIONE!!!, nel file " & strFileCfg & " mancano Server, Database, Utente o Password.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
                AggiungiLogFile(strFileLog, Now() & " : Chiavi mancanti nel file di configurazione: " & strFileCfg)
                Exit Sub
            End If
            ' SqlConnectionStringBuilder quotes values containing ";" or "=", so such values
            ' cannot break the connection string. The result is kept in sAdoConnect and opened
            ' only in step 2.
            sAdoConnect = New SqlClient.SqlConnectionStringBuilder With {.DataSource = strServer, .InitialCatalog = strDatabase, .UserID = strUtente, .Password = Decodifica(strPassword)}.ConnectionString

            ' Step 1: the package list and the packages, from the update site into the Download folder.
            strUrl = Configuration.ConfigurationManager.AppSettings("IndirizzoAggiornamenti")
            strPwdPacchetti = Configuration.ConfigurationManager.AppSettings("PasswordPacchetti")
            ' The Download folder sits beside the executable. CreateDirectory does nothing when
            ' the folder already exists.
            sPathFileDownlading = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Download")
            Try
                Directory.CreateDirectory(sPathFileDownlading)
                StBar.Items("ToolStripStatusLabel").Text = "Download pacchetti di aggiornamento in corso, ATTENDERE !!!!!"
                ScaricaFile(strUrl & "pacchetti.txt", Path.Combine(sPathFileDownlading, "pacchetti.txt"))
                Pacchetti = New ArrayPacchetti() {}
                ' PathFileScaricato was just set by ScaricaFile, so this reads the package list
                ' that was downloaded a moment ago.
                For Each strRiga As String In File.ReadAllLines(PathFileScaricato)
                    If Trim(strRiga) <> "" Then
                        ' Each non-blank line is ID;Modulo;Data;File;Varie. Fewer than five fields
                        ' or a non-numeric ID raises an exception, which the Catch below turns
                        ' into the end of the update before any package is downloaded.
                        campi = Split(strRiga, ";")
                        ' Grows the array by one slot per line: with Length 0, ReDim to upper
                        ' bound 0 gives Length 1, and the new entry is filled through index Length
                        ' - 1.
                        ReDim Preserve Pacchetti(Pacchetti.Length)
                        Pacchetti(Pacchetti.Length - 1).ID = CInt(campi(0))
                        Pacchetti(Pacchetti.Length - 1).Modulo = Trim(campi(1))
                        Pacchetti(Pacchetti.Length - 1).Data = Trim(campi(2))
                        Pacchetti(Pacchetti.Length - 1).File = Trim(campi(3))
                        Pacchetti(Pacchetti.Length - 1).Varie = campi(4)
                    End If
                Next
                For Each Pacchetto As ArrayPacchetti In Pacchetti
                    ' The current name is kept in sNameDownloadingFiles so the error message in
                    ' the Catch names the package that failed. Each package is saved under its
                    ' listed name in the Download folder.
                    sNameDownloadingFiles = Pacchetto.File
                    lbComponenti.Text = sNameDownloadingFiles
                    AggiungiLogFile(strFileLog, Now() & " : Download pacchetto: " & strUrl & sNameDownloadingFiles)
                    ScaricaFile(strUrl & sNameDownloadingFiles, Path.Combine(sPathFileDownlading, sNameDownloadingFiles))
                    ' The counter moves only after ScaricaFile returns, so after a failure it
                    ' holds the number of packages fully downloaded.
                    nVarNumeroLocaleFileDownload = nVarNumeroLocaleFileDownload + 1
                Next
            Catch ex As Exception
                ' Any step-1 failure sets the abnormal-end flag and leaves the sub before
                ' fmBrowser is shown and before anything reaches the installation folder or the
                ' database.
                bVarSemaforoDownloadTerminatoAnomalo = True
                MessageBox.Show("Errore durante il download dei pacchetti di aggiornamento (" & sNameDownloadingFiles & "), Errore: " & ex.Message & ", contattare assistenza tecnica area Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
                AggiungiLogFile(strFileLog, Now() & " : Errore durante il download dei pacchetti di aggiornamento, Errore: " & ex.Message)
                StBar.Items("ToolStripStatusLabel").Text = "Download terminato con errori"
                Exit Sub
            End Try
            AggiungiLogFile(strFileLog, Now() & " : Pacchetti scaricati: " & nVarNumeroLocaleFileDownload)

            ' Reset before the modal dialog, so a value left from an earlier run cannot cancel
            ' this one; after the dialog closes, True ends the update here.
            bNonProseguiAgg = False
            Using frm As New fmBrowser
                frm.ShowDialog(Me)
            End Using
            If bNonProseguiAgg Then
                AggiungiLogFile(strFileLog, Now() & " : Aggiornamento annullato dall'utente dopo il download")
                StBar.Items("ToolStripStatusLabel").Text = "Aggiornamento annullato"
                Exit Sub
            End If

            ' Step 2: the plain components into the installation folder, then the database.
            StBar.Items("ToolStripStatusLabel").Text = "Caricamento componenti sul Server, ATTENDERE !!!!!"
            ProgressBar3.Value = 0
            For intPacchetto As Integer = 0 To Pacchetti.Length - 1
                lbComponenti.Text = Pacchetti(intPacchetto).File
                ' Each package keeps its listed file name: it is read from the Download folder and
                ' written to the same name in the installation folder.
                strDestinazione = Path.Combine(strCartellaInstallazione, Pacchetti(intPacchetto).File)
                AggiungiLogFile(strFileLog, Now() & " : Caricamento componente: " & strDestinazione)
                ' Key and IV are both built from the PasswordPacchetti setting, and the same pair
                ' is used for every package.
                DeoffuscaFile(Path.Combine(sPathFileDownlading, Pacchetti(intPacchetto).File), strDestinazione, CreateKey(strPwdPacchetti), CreateIV(strPwdPacchetti), OffuscAction.ActionDeoffusc)
                ' A missing destination file stops the loop, so later packages and the whole
                ' database step are skipped. Components already written in this loop stay in
                ' place.
                If Not File.Exists(strDestinazione) Then
                    MessageBox.Show("Errore durante il caricamento del componente " & strDestinazione & ", aggiornamento interrotto, contattare assistenza tecnica area Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    AggiungiLogFile(strFileLog, Now() & " : Componente non caricato, aggiornamento interrotto: " & strDestinazione)
                    lbComponenti.Text = "Errore"
                    Exit Sub
                End If
                ' Example: with 3 packages the bar reads 33, 66 and 100. Integer division keeps it
                ' within 0 to 100, and an empty list never enters the loop, so there is no
                ' division by zero.
                ProgressBar3.Value = (intPacchetto + 1) * 100 \ Pacchetti.Length
                ' DoEvents lets the label and the bar repaint during the loop, which runs on the
                ' UI thread.
                Application.DoEvents()
            Next

            ' The four database procedures run in this order on one open connection, and only
            ' after every component was written. Using closes the connection even when one of them
            ' throws into the outer Catch.
            Using NortaliaConnection As New SqlClient.SqlConnection(sAdoConnect)
                NortaliaConnection.Open()
                SettaDB(strProfilo, NortaliaConnection, strDatabase)
                CreaMenùAiuto(strProfilo, NortaliaConnection)
                CreaRifRivenditore(strProfilo, NortaliaConnection)
                CaricaOpzioniRegistro(strProfilo, NortaliaConnection)
                NortaliaConnection.Close()
            End Using
            AggiungiLogFile(strFileLog, Now() & " : Aggiornamento completato, profilo: " & strProfilo)
            StBar.Items("ToolStripStatusLabel").Text = "Aggiornamento completato"

        Catch ex As Exception
            MessageBox.Show("Errore durante l'esecuzione del processo nella funzione cmdScaricaFile_Click, Errore: " & ex.Message & ", contattare assistenza tecnica area Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
            AggiungiLogFile(strFileLog, Now() & " : Errore durante l'esecuzione del processo nella funzione cmdScaricaFile_Click, Errore: " & ex.Message)
        Finally
            Cursor = Cursors.Arrow
        End Try

    End Sub

    ''' <summary>
    ''' Downloads one file, showing its bytes in ProgressBar3; PathFileScaricato is the file written.
    ''' </summary>
    Private Sub ScaricaFile(strUrl As String, strDestinazione As String)

        ' Data is copied in 4096-byte chunks, and the bar is updated after each chunk.
        Dim bytBuffer(4095) As Byte
        Dim intLetti As Integer

        ' WebRequest.Create picks the handler from the URL scheme. The response and both streams
        ' are disposed by the Using blocks even when a read fails.
        Using risposta As Net.WebResponse = Net.WebRequest.Create(strUrl).GetResponse()
            DimensioniFile = risposta.ContentLength
            DimensioniFileAttualiFile = 0
            ProgressBar3.Value = 0
            ' FileMode.Create replaces any file of the same name, so a new run overwrites earlier
            ' downloads.
            Using sInput As Stream = risposta.GetResponseStream(), sOutput As New FileStream(strDestinazione, FileMode.Create)
                intLetti = sInput.Read(bytBuffer, 0, bytBuffer.Length)
                While intLetti > 0
                    sOutput.Write(bytBuffer, 0, intLetti)
                    DimensioniFileAttualiFile = DimensioniFileAttualiFile + intLetti
                    ' Example: 10,000 of 40,000 bytes gives 10,000 * 100 \ 40,000 = 25. Math.Min
                    ' caps the value at 100 when more bytes arrive than were declared.
                    If DimensioniFile > 0 Then ProgressBar3.Value = CInt(Math.Min(100, DimensioniFileAttualiFile * 100 \ DimensioniFile))
                    Application.DoEvents()
                    intLetti = sInput.Read(bytBuffer, 0, bytBuffer.Length)
                End While
            End Using
        End Using
        ' Set only after the streams are closed; a failed download throws before this line, and
        ' the path keeps its previous value.
        PathFileScaricato = strDestinazione

    End Sub

    Private Sub fmDownload_Resize(sender As Object, e As EventArgs) Handles Me.Resize

    End Sub

    Private Sub fmDownload_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim strRiga As String
        Dim strParam As String
        Dim strParamCfg As String
        Dim strPathProg As String
        Dim strNomeAppl As String
        Dim strKEY As String
        Dim intCpu As Integer
        Dim strRegKey As String
        Dim blnProfiloTrovato As Boolean
        Dim blnCfgRiceved As Boolean
        Dim dirSelectedDir As DirectoryInfo
        Dim dirFiles() As FileInfo
        Dim singleFile As FileInfo
        Dim intPosArr As Integer
        Dim strProfiloCfg As String


        InterrompiProcesso = False
        ' Shows the running build's version in the form.
        Label24.Text = "Rel. " & Application.ProductVersion


        ' Only an empty argument or "." means no profile was requested; the value is uppercased,
        ' so the match below ignores case.
        strParam = Trim(UCase(Command))
        If Trim(strParam) = "" Or Trim(strParam) = "." Then
            strParamCfg = ""
        Else
            strParamCfg = Trim(strParam)
        End If

        strRiga = strParamCfg

        strKEY = ""
        strRegKey = ""
        strNomeAppl = ""
        strPathProg = ""
        blnProfiloTrovato = False
        blnCfgRiceved = False
        dirSelectedDir = Nothing
        dirFiles = Nothing
        singleFile = Nothing
        intPosArr = 0
        strProfiloCfg = ""


        Try

            ' Pass 0 reads the 32-bit registry view under Wow6432Node, pass 1 the native view, so
            ' both 32- and 64-bit installs are listed.
            For intCpu = 0 To 1

                strKEY = ""
                strNomeAppl = ""
                strPathProg = ""

                If intCpu = 0 Then
                    ' System 64 bit
                    strRegKey = "Wow6432Node\"
                Else
                    strRegKey = ""
                End If

                ' Keys 1 to 20 are the numbered installations; 21 is the unnumbered key.
                For n As Integer = 1 To 21

                    strKEY = ""
                    strNomeAppl = ""
                    strPathProg = ""

                    If n = 21 Then
                        strKEY = "NTSInformaticaBusiness_is1"
                    Else
                        strKEY = "NTSInformaticaBusNet" & n & "_is1"
                    End If

                    ' A missing key makes GetValue return Nothing, which CStr turns into "", so
                    ' absent installations are skipped.
                    strPathProg = Trim(CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\" & strRegKey & "Microsoft\Windows\CurrentVersion\Uninstall\" & strKEY, "InstallLocation", "")))
                    If strPathProg <> "" Then

                        ' Doubled backslashes are collapsed. The last character is then dropped
                        ' because the value is expected to end with "\": "C:\Prog\" becomes
                        ' "C:\Prog", the form stored in the list item and given a "\" again for
                        ' DirectoryInfo.
                        strPathProg = Replace(strPathProg, "\\", "\")
                        strPathProg = Mid(strPathProg, 1, Len(strPathProg) - 1)
                        ' The bracket text becomes "DisplayName - Rel: DisplayVersion". Missing
                        ' values read as "", which still leaves the " - Rel: " part.
                        strNomeAppl = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\" & strRegKey & "Microsoft\Windows\CurrentVersion\Uninstall\" & strKEY, "DisplayName", "")) & " - Rel: " & CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\" & strRegKey & "Microsoft\Windows\CurrentVersion\Uninstall\" & strKEY, "DisplayVersion", ""))


                        dirSelectedDir = New IO.DirectoryInfo(strPathProg & "\")
                        ' A missing or unreadable folder lists no profile; the scan goes on with
                        ' the next key.
                        Try
                            dirFiles = dirSelectedDir.GetFiles()
                        Catch ex As IO.IOException
                            Continue For
                        Catch ex As UnauthorizedAccessException
                            Continue For
                        End Try

                        For Each singleFile In dirFiles

                            ' The extension is uppercased, so ".cfg" and ".Cfg" also count.
                            ' blnCfgRiceved only records that at least one profile was listed.
                            If UCase(singleFile.Extension) = ".CFG" Then

                                blnCfgRiceved = True

                                ' Item format is "profile [name - Rel: version], {folder}", which
                                ' the lookup below parses by the first "[". Example: "AZ1.CFG"
                                ' becomes "AZ1 [...], {C:\Prog}" after the four-character
                                ' extension is cut.
                                ComboProfili.Items.Add(Mid(singleFile.Name, 1, Len(singleFile.Name) - 4) & " [" & strNomeAppl & "], {" & strPathProg & "}")

                            End If

                        Next


                    End If

                Next

            Next

            ' Added after every detected profile, so it is always the last item; the click handler
            ' relies on that position to spot the manual case.
            ComboProfili.Items.Add("(Selezione manuale file di configurazione profilo [*.CFG])")


            ' With no profile found, nothing is selected. The user must then pick an item, usually
            ' the manual entry, before the click handler will proceed.
            If blnCfgRiceved = False Then

                MessageBox.Show("ATTENZIONE!!!, nessun profilo di installazione Business rilevato su questo PC, selezionare manualmente il file di configurazione (*.CFG) oppure contattare il reparto tecnico Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Else

                ' Found profiles come first and the manual entry is last, so index 0 is the first
                ' detected profile.
                ComboProfili.SelectedIndex = 0

                ' The command-line profile is looked up only when at least one profile was
                ' detected.
                If strParamCfg <> "" Then


                    ' The loop does not stop on a match, so with duplicate profile names in two
                    ' installations the last one wins.
                    For intIndice As Integer = 0 To ComboProfili.Items.Count - 1

                        ' The manual entry also contains "[", so InStr is never 0 here and Mid
                        ' never gets a negative length; an install name with "[" in the profile
                        ' part would break the match.
                        intPosArr = InStr(ComboProfili.Items.Item(intIndice).ToString, "[")
                        strProfiloCfg = Trim(Mid(ComboProfili.Items.Item(intIndice).ToString, 1, intPosArr - 1))

                        ' Both sides are uppercased and strParamCfg already is, so "az1" on the
                        ' command line matches the item "AZ1 [...]".
                        If UCase(strProfiloCfg) = UCase(strParamCfg) Then
                            ComboProfili.SelectedIndex = intIndice
                            blnProfiloTrovato = True
                        End If

                    Next

                    ' Without a match, the first detected profile stays selected and only this
                    ' warning is shown.
                    If blnProfiloTrovato = False Then
                        MessageBox.Show("ATTENZIONE!!!, il profilo passato da riga di comando (" & strParamCfg & ") non corrisponde a nessun profilo installato su questo PC, se il problema persiste contattare reparto tecnico Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                End If

            End If

        Catch ex As Exception
            ' Errors during the scan are only shown. The list keeps the items added so far, and
            ' the manual entry is missing if the failure came before it was added.
            MessageBox.Show("Errore durante l'esecuzione del processo nella funzione fmDownload_Load, Errore: " & ex.Message & ", contattare assistenza tecnica area Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
