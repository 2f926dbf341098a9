Imports System.IO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class fmDownload
    Inherits System.Windows.Forms.Form

    Public DimensioniFile As Long
    Public DimensioniFileAttualiFile As Long
    Public PathFileScaricato As String
    Public InterrompiProcesso As Boolean

    Private strFileToOffusc As String
    Private strFileToDeoffusc As String
    Private strOutputOffusc As String
    Private strOutputDeoffusc As String

    Private fsInput As FileStream
    Private fsOutput As FileStream

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub cmdEsci_Click(sender As Object, e As EventArgs) Handles cmdEsci.Click
        Me.Close()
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

                        strPathProg = Replace(strPathProg, "\\", "\")
                        strPathProg = Mid(strPathProg, 1, Len(strPathProg) - 1)
                        strNomeAppl = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\" & strRegKey & "Microsoft\Windows\CurrentVersion\Uninstall\" & strKEY, "DisplayName", "")) & " - Rel: " & CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\" & strRegKey & "Microsoft\Windows\CurrentVersion\Uninstall\" & strKEY, "DisplayVersion", ""))


                        dirSelectedDir = New IO.DirectoryInfo(strPathProg & "\")
                        ' If the folder is missing or unreadable, the exception ends the whole
                        ' scan in the Catch below, so later keys are not read and the manual entry
                        ' is never added.
                        dirFiles = dirSelectedDir.GetFiles()

                        For Each singleFile In dirFiles

                            If UCase(singleFile.Extension) = ".CFG" Then

                                blnCfgRiceved = True

                                ' Item format is "profile [name - Rel: version], {folder}", which
                                ' the lookup below parses by the first "[". Example: "AZ1.CFG"
                                ' becomes "AZ1 [...], {C:\Prog}" after the four-character
                                ' extension is cut.
                                ComboProfili.Items.Add(Mid(singleFile.ToString, 1, Len(singleFile.ToString) - 4) & " [" & strNomeAppl & "], {" & strPathProg & "}")

                            End If

                        Next


                    End If

                Next

            Next

            ComboProfili.Items.Add("(Selezione manuale file di configurazione profilo [*.CFG])")


            If blnCfgRiceved = False Then

                MessageBox.Show("ATTENZIONE!!!, nessun profilo di installazione Business rilevato su questo PC, selezionare manualmente il file di configurazione (*.CFG) oppure contattare il reparto tecnico Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Else

                ' Found profiles come first and the manual entry is last, so index 0 is the first
                ' detected profile.
                ComboProfili.SelectedIndex = 0

                If strParamCfg <> "" Then


                    ' The loop does not stop on a match, so with duplicate profile names in two
                    ' installations the last one wins.
                    For intIndice As Integer = 0 To ComboProfili.Items.Count - 1

                        ' The manual entry also contains "[", so InStr is never 0 here and Mid
                        ' never gets a negative length; an install name with "[" in the profile
                        ' part would break the match.
                        intPosArr = InStr(ComboProfili.Items.Item(intIndice).ToString, "[")
                        strProfiloCfg = Trim(Mid(ComboProfili.Items.Item(intIndice).ToString, 1, intPosArr - 1))

                        If UCase(strProfiloCfg) = UCase(strParamCfg) Then
                            ComboProfili.SelectedIndex = intIndice
                            blnProfiloTrovato = True
                        End If

                    Next

                    If blnProfiloTrovato = False Then
                        MessageBox.Show("ATTENZIONE!!!, il profilo passato da riga di comando (" & strParamCfg & ") non corrisponde a nessun profilo installato su questo PC, se il problema persiste contattare reparto tecnico Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("Errore durante l'esecuzione del processo nella funzione fmDownload_Load, Errore: " & ex.Message & ", contattare assistenza tecnica area Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
