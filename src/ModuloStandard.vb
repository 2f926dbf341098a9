' Provides shared state and helpers for a download and update process: flags and counters, an
' appending log file capped at about one megabyte, a check for process bitness, a
' character-by-character string decoding, and a lookup of the operating system name. The
' procedures don't call each other, except that Return_SO logs through AggiungiLogFile into the
' path held in strFileLog. The public fields are module-level, so every form shares them, such as
' bNonProseguiAgg, which fmBrowser sets.
Imports System.Data.SqlClient
Imports System.Environment

Module ModuloStandard

    ''' <summary>
    ''' Groups an integer ID with four string fields, all public and uninitialised until assigned.
    ''' </summary>
    Structure ArrayPacchetti
        Public ID As Integer
        Public Modulo As String
        Public Data As String
        Public File As String
        Public Varie As String
    End Structure

    Public bVarSemaforoDownloadTerminatoAnomalo As Boolean = False
    Public nVarNumeroGlobaleFileDownload As Integer = 0         ' variabile valorizzabile solo in sede di rete dove è presente il file DownloadCounter.txt
    Public nVarNumeroLocaleFileDownload As Integer = 0          ' variabile che memorizza la conta degli allegati AdE scaricati in questo giro.
    Public sPathFileDownlading As String = ""

    '------------------------------------------------------------------------
    'ID file di log attività
    '------------------------------------------------------------------------
    Public strFileLog As String = ""

    Public sNameDownloadingFiles As String = ""
    '------------------------------------------------------------------------
    'Flag aggiornamento proseguito
    '------------------------------------------------------------------------
    Public bNonProseguiAgg As Boolean = False

    '--------------------------------------------------------------------------
    ' Stringa connection x Ado environment
    '--------------------------------------------------------------------------
    Public sAdoConnect As String = ""


    ''' <summary>
    ''' Appends one line to strPathFile and creates the file if it is missing; any error, such as an
    ''' invalid path, is swallowed, so logging never interrupts the caller.
    ''' </summary>
    Sub AggiungiLogFile(strPathFile As String, strMsg As String)

        Try
            '------------------------------------------------------------
            If Dir(strPathFile) <> "" Then
                Dim di As New IO.FileInfo(strPathFile)
                Dim SizeFile As Long = di.Length
                ' Above 1,000,000 bytes the file is deleted, so the line written next starts a
                ' fresh log instead of growing without limit.
                If SizeFile > 1000000 Then
                    Kill(strPathFile)
                End If

            End If
            '------------------------------------------------------------
            Dim objWriter As New System.IO.StreamWriter(strPathFile, True)
            '------------------------------------------------------------
            objWriter.WriteLine(strMsg)
            '------------------------------------------------------------
            objWriter.Flush()
            '------------------------------------------------------------
            objWriter.Close()
            '------------------------------------------------------------
        Catch ex As Exception
            '------------------------------------------------------------
        Finally
            '------------------------------------------------------------
        End Try

    End Sub

    'per testare se il processo sia x64 o x32 bit
    Function IsWin64Bit() As Boolean

        ' IntPtr.Size reports the pointer width of the running process, not of the operating
        ' system, so a 32-bit process on 64-bit Windows returns False.
        Select Case IntPtr.Size
            Case 4
                Return False
            Case Else
                Return True
        End Select

    End Function

    '-----------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------
    Function Decodifica(ByRef strPwd As String) As String

        ' Built up one character at a time and then written back to the ByRef argument, so the
        ' caller's variable is replaced by the result.
        Dim strEncode As String = ""
        Try
            '--------------------------------------------------------------------------------------------------------------------------
            '--------------------------------------------------------------------------------------------------------------------------
            Dim intChar As Integer
            Dim i As Integer
            ' An empty input skips the loop and returns an empty string; because i never reaches
            ' strPwd.Length, i Mod strPwd.Length is simply i.
            For i = 0 To strPwd.Length - 1
                ' carattere x carattere
                intChar = Asc(strPwd(i)) - (i Mod strPwd.Length)

                ' xor fra il carattere ottenuto e la lunghezza della stringa
                intChar = intChar Xor strPwd.Length

                ' A code made negative by the subtraction makes Chr throw; the message box is then
                ' shown and the function returns Nothing.
                strEncode = strEncode & Chr(intChar)
            Next
            strPwd = strEncode
            '------------------------------------------------------------------------------------------------------------
            Return strPwd
            '------------------------------------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("Errore durante l'esecuzione del processo di preparazione ambiente su funzione Decodifica, Errore: " & ex.Message, "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
            '------------------------------------------------------------
        Finally
            '------------------------------------------------------------
        End Try

    End Function

    Public Function Return_SO() As String

        Try

            ' Logging goes to strFileLog, so it needs to be set first; AggiungiLogFile ignores an
            ' empty or bad path.
            AggiungiLogFile(strFileLog, "Sono dentro alla funzione Retrun_SO, sistema operativo rilevato: " & Environment.OSVersion.ToString)
            '----------------------------------------------------------------------------------------------
            Return My.Computer.Info.OSFullName
            '----------------------------------------------------------------------------------------------

        Catch ex As InvalidOperationException

            ' Only InvalidOperationException is caught and turned into a readable message string;
            ' any other exception reaches the caller.
            Return "Emerso Errore, impossibile identificare il Sistema Operativo attualmente utilizzato: " & ex.Message
            '----------------------------------------------------------------------------------------------

        End Try


    End Function


End Module
