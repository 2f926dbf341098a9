' Helper routines for the fmDownload form. SettaDB takes the database named by its strAdoPrcName
' argument, plus each company database listed in AZIENDE with provider SQLOLEDB, and runs ALTER
' DATABASE on any whose sys.databases row shows AUTO_CLOSE or AUTO_SHRINK on. CreateKey and
' CreateIV hash a password with SHA-512 and split the digest into a 32-byte key and a 16-byte IV
' for DeoffuscaFile, which streams a file through a Rijndael encryptor or decryptor. The
' Importazione functions build literal SQL against REGDIR and REGPROP, quoting every value through
' cStrSql. They log to the file in strFileLog and return True only when no exception occurs.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Data.SqlClient

Partial Public Class fmDownload
    Inherits System.Windows.Forms.Form

    'Dichiarazione Variabili per File Offuscati

#Region "Funzioni/Subs"

    ''' <summary>
    ''' Works through three phases on NortaliaConnection: the strAdoPrcName database, then the
    ''' company list, then each company database. ExecuteNonQuery needs an already open connection,
    ''' while Fill opens and closes a closed one by itself. The ALTER steps therefore depend on the
    ''' caller having opened the connection.
    ''' </summary>
    Private Sub SettaDB(ProfiloInst As String, NortaliaConnection As SqlClient.SqlConnection, strAdoPrcName As String)
        Dim strSQL As String = ""
        Dim Sqlcmd, SqlcmdAziende As SqlCommand
        Dim Result As Integer = 0
        Dim SqlcmdVerifica As SqlCommand

        Try
            ' A row comes back only when a database with exactly this name exists and has
            ' auto-close on. Zero rows means there is nothing to change. A Nothing name is
            ' replaced by the empty string, which matches no database.
            strSQL = "SELECT * FROM sys.databases where name = @NomeDB and is_auto_close_on = 1"
            AggiungiLogFile(strFileLog, DateAndTime.Now & " :  lancio la Query SQL: " & strSQL)
            SqlcmdVerifica = New SqlCommand(strSQL, NortaliaConnection)
            SqlcmdVerifica.CommandType = CommandType.Text
            SqlcmdVerifica.Parameters.AddWithValue("@NomeDB", If(strAdoPrcName, ""))
            Dim da As SqlDataAdapter = New SqlDataAdapter(SqlcmdVerifica)
            Dim ds As DataSet = New DataSet()
            Dim dtb As DataTable = New DataTable("MiaTabellaDB")
            ds.Tables.Add(dtb)
            da.Fill(dtb)
            If dtb.Rows.Count > 0 Then
                ' ALTER DATABASE cannot take the name as a parameter, so the name is
                ' bracket-quoted with each "]" doubled. For example, ab]c becomes [ab]]c], which
                ' keeps the whole name a single identifier.
                strSQL = "ALTER DATABASE [" & Replace(strAdoPrcName, "]", "]]") & "] SET AUTO_CLOSE OFF"
                AggiungiLogFile(strFileLog, DateAndTime.Now & " : Lancio Query SQL: " & strSQL)
                Sqlcmd = New SqlCommand(strSQL, NortaliaConnection)
                Sqlcmd.CommandType = CommandType.Text
                ' Gives the ALTER up to 1000 seconds instead of the 30-second default of
                ' SqlCommand.
                Sqlcmd.CommandTimeout = 1000
                Result = Sqlcmd.ExecuteNonQuery
                Sqlcmd.Dispose()
            End If
            ' Releases the check objects before the same variables are reused for the auto-shrink
            ' check.
            SqlcmdVerifica.Dispose()
            SqlcmdVerifica = Nothing
            dtb.Clear()
            dtb = Nothing
            ds.Clear()
            ds = Nothing

            ' The same two-step pattern as above, now for auto-shrink: check first, and alter only
            ' when a row is found.
            strSQL = "SELECT * FROM sys.databases where name = @NomeDB and is_auto_shrink_on = 1"
            AggiungiLogFile(strFileLog, DateAndTime.Now & " :  lancio la Query SQL: " & strSQL)
            SqlcmdVerifica = New SqlCommand(strSQL, NortaliaConnection)
            SqlcmdVerifica.CommandType = CommandType.Text
            SqlcmdVerifica.Parameters.AddWithValue("@NomeDB", If(strAdoPrcName, ""))
            da = New SqlDataAdapter(SqlcmdVerifica)
            ds = New DataSet()
            dtb = New DataTable("MiaTabellaDB")
            ds.Tables.Add(dtb)
            da.Fill(dtb)
            If dtb.Rows.Count > 0 Then
                strSQL = "ALTER DATABASE [" & Replace(strAdoPrcName, "]", "]]") & "] SET AUTO_SHRINK OFF"
                AggiungiLogFile(strFileLog, DateAndTime.Now & " : Lancio Query SQL: " & strSQL)
                Sqlcmd = New SqlCommand(strSQL, NortaliaConnection)
                Sqlcmd.CommandType = CommandType.Text
                Sqlcmd.CommandTimeout = 1000
                Result = Sqlcmd.ExecuteNonQuery
                Sqlcmd.Dispose()
            End If
            SqlcmdVerifica.Dispose()
            SqlcmdVerifica = Nothing
            dtb.Clear()
            dtb = Nothing
            ds.Clear()
            ds = Nothing

            AggiungiLogFile(strFileLog, DateAndTime.Now & " : Estraggo e Ciclo tutte DB aziende installate, ATTENDERE !!!!!")
            ' The status text and DoEvents let the form repaint before the loop starts. The loop
            ' itself never calls DoEvents, so the window does not respond until SettaDB returns.
            StBar.Items("ToolStripStatusLabel").Text = "Estraggo e Ciclo tutte DB aziende installate, ATTENDERE !!!!!"
            StBar.Refresh()
            Application.DoEvents()

            ' Only companies whose az_adoprovider is exactly 'SQLOLEDB' are selected. Each
            ' company's AzCodaz is then treated as the name of its database.
            strSQL = "SELECT AZIENDE.AzCodaz, AZIENDE.AzDescr, AZIENDE.az_adoprovider FROM AZIENDE WHERE (((AZIENDE.az_adoprovider)='SQLOLEDB'))"
            AggiungiLogFile(strFileLog, DateAndTime.Now & " :  lancio la Query SQL: " & strSQL)
            SqlcmdAziende = New SqlCommand(strSQL, NortaliaConnection)
            SqlcmdAziende.CommandType = CommandType.Text
            Dim daAziende As SqlDataAdapter = New SqlDataAdapter(SqlcmdAziende)
            Dim dsAziende As DataSet = New DataSet()
            Dim dtbAziende As DataTable = New DataTable("MiaTabellaDB")
            dsAziende.Tables.Add(dtbAziende)
            daAziende.Fill(dtbAziende)
            If dtbAziende.Rows.Count > 0 Then
                ' Each company goes through the same auto-close and auto-shrink checks, with the
                ' trimmed AzCodaz as the database name. A code with no database of that name
                ' returns zero rows and is passed over without error.
                For Each row As DataRow In dtbAziende.Rows

                    AggiungiLogFile(strFileLog, DateAndTime.Now & " :  Processo Azienda: " & Trim(row("AzCodaz")))

                    strSQL = "SELECT * FROM sys.databases where name = @NomeDB and is_auto_close_on = 1"
                    AggiungiLogFile(strFileLog, DateAndTime.Now & " :  lancio la Query SQL: " & strSQL)
                    SqlcmdVerifica = New SqlCommand(strSQL, NortaliaConnection)
                    SqlcmdVerifica.CommandType = CommandType.Text
                    SqlcmdVerifica.Parameters.AddWithValue("@NomeDB", Trim(row("AzCodaz")))
                    da = New SqlDataAdapter(SqlcmdVerifica)
                    ds = New DataSet()
                    dtb = New DataTable("MiaTabellaDB")
                    ds.Tables.Add(dtb)
                    da.Fill(dtb)
                    If dtb.Rows.Count > 0 Then
                        ' Quotes the trimmed company code the same way as the name in the first
                        ' phase, so a "]" inside the code cannot end the identifier early.
                        strSQL = "ALTER DATABASE [" & Replace(Trim(row("AzCodaz")), "]", "]]") & "] SET AUTO_CLOSE OFF"
                        AggiungiLogFile(strFileLog, DateAndTime.Now & " : Lancio Query SQL: " & strSQL)
                        Sqlcmd = New SqlCommand(strSQL, NortaliaConnection)
                        Sqlcmd.CommandType = CommandType.Text
                        Sqlcmd.CommandTimeout = 1000
                        Result = Sqlcmd.ExecuteNonQuery
                        Sqlcmd.Dispose()
                    End If
                    SqlcmdVerifica.Dispose()
                    SqlcmdVerifica = Nothing
                    dtb.Clear()
                    dtb = Nothing
                    ds.Clear()
                    ds = Nothing

                    strSQL = "SELECT * FROM sys.databases where name = @NomeDB and is_auto_shrink_on = 1"
                    AggiungiLogFile(strFileLog, DateAndTime.Now & " :  lancio la Query SQL: " & strSQL)
                    SqlcmdVerifica = New SqlCommand(strSQL, NortaliaConnection)
                    SqlcmdVerifica.CommandType = CommandType.Text
                    SqlcmdVerifica.Parameters.AddWithValue("@NomeDB", Trim(row("AzCodaz")))
                    da = New SqlDataAdapter(SqlcmdVerifica)
                    ds = New DataSet()
                    dtb = New DataTable("MiaTabellaDB")
                    ds.Tables.Add(dtb)
                    da.Fill(dtb)
                    If dtb.Rows.Count > 0 Then
                        strSQL = "ALTER DATABASE [" & Replace(Trim(row("AzCodaz")), "]", "]]") & "] SET AUTO_SHRINK OFF"
                        AggiungiLogFile(strFileLog, DateAndTime.Now & " : Lancio Query SQL: " & strSQL)
                        Sqlcmd = New SqlCommand(strSQL, NortaliaConnection)
                        Sqlcmd.CommandType = CommandType.Text
                        Sqlcmd.CommandTimeout = 1000
                        Result = Sqlcmd.ExecuteNonQuery
                        Sqlcmd.Dispose()
                    End If
                    SqlcmdVerifica.Dispose()
                    SqlcmdVerifica = Nothing
                    dtb.Clear()
                    dtb = Nothing
                    ds.Clear()
                    ds = Nothing

                Next
            End If
            ' The company table and its command are released only after the loop finishes.
            daAziende.Dispose()
            SqlcmdAziende.Dispose()
            SqlcmdAziende = Nothing
            dtbAziende.Clear()
            dtbAziende = Nothing
            dsAziende.Clear()
            dsAziende = Nothing

        Catch ex As Exception
            ' Any exception stops all remaining work, including the companies not yet processed.
            ' ALTER statements that already ran stay in effect. The error is shown, written to the
            ' log, and flagged on lbComponenti.
            MessageBox.Show("Errore durante l'esecuzione del processo nella funzione SettaDB, Errore: " & ex.Message & ", contattare assistenza tecnica area Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
            lbComponenti.Text = "Errore"
            AggiungiLogFile(strFileLog, DateAndTime.Now & " Errore durante l'esecuzione del processo nella funzione SettaDB, Errore: " & ex.Message)
        Finally
            ' Runs on success and on failure, so the cursor always returns to the arrow.
            Me.Cursor = Cursors.Arrow
        End Try
    End Sub

    ''' <summary>
    ''' Produces the 256-bit key used by DeoffuscaFile. Each character becomes one byte through Asc,
    ''' the bytes are hashed with SHA-512, and the first 32 of the 64 digest bytes are kept. The
    ''' same password always gives the same key.
    ''' </summary>
    Private Function CreateKey(ByVal strPassword As String) As Byte()

        ' Convert strPassword to an array and store in chrData. 
        Dim chrData() As Char = strPassword.ToCharArray

        ' Use intLength to get strPassword size. 
        Dim intLength As Integer = chrData.GetUpperBound(0)

        ' Declare bytDataToHash and make it the same size as chrData.
        Dim bytDataToHash(intLength) As Byte
        ' Use For Next to convert and store chrData into  bytDataToHash.
        For i As Integer = 0 To chrData.GetUpperBound(0)
            ' For example, "A" gives Asc 65, which is stored as byte 65. A character whose Asc
            ' code falls outside 0 to 255 makes CByte throw an OverflowException.
            bytDataToHash(i) = CByte(Asc(chrData(i)))
        Next
        ' Declare what hash to use.
        Dim SHA512 As New System.Security.Cryptography.SHA512Managed()

        ' Declare bytResult, Hash bytDataToHash and store it in bytResult.
        Dim bytResult As Byte() = SHA512.ComputeHash(bytDataToHash)

        ' Declare bytKey(31).  It will hold 256 bits.
        Dim bytKey(31) As Byte

        ' Use For Next to put a specific size (256 bits) of  
        ' bytResult into bytKey. The 0 To 31 will put the first 256 bits 
        ' of 512 bits into bytKey. 
        For i As Integer = 0 To 31
            ' The key takes digest bytes 0 to 31, and CreateIV takes bytes 32 to 47 of the same
            ' digest. Key and IV therefore come from parts of one hash that do not overlap.
            bytKey(i) = bytResult(i)
        Next

        Return bytKey ' Return the key.
    End Function


    ''' <summary>
    ''' Repeats the hashing in CreateKey exactly, so the same password yields the matching IV. The
    ''' 16 bytes fit RijndaelManaged's default 128-bit block size, which CreateEncryptor and
    ''' CreateDecryptor need for the IV length.
    ''' </summary>
    Private Function CreateIV(ByVal strPassword As String) As Byte()

        ' Convert strPassword to an array and store in chrData.
        Dim chrData() As Char = strPassword.ToCharArray
        ' Use intLength to get strPassword size.
        Dim intLength As Integer = chrData.GetUpperBound(0)
        ' Declare bytDataToHash and make it the same size as chrData.
        Dim bytDataToHash(intLength) As Byte

        ' Use For Next to convert and store chrData into  
        ' bytDataToHash.
        For i As Integer = 0 To chrData.GetUpperBound(0)
            ' Must convert characters exactly as CreateKey does; otherwise the IV would come from
            ' a different digest than the key.
            bytDataToHash(i) = CByte(Asc(chrData(i)))
        Next

        ' Declare what hash to use.
        Dim SHA512 As New System.Security.Cryptography.SHA512Managed

        ' Declare bytResult, Hash bytDataToHash and store it in  
        ' bytResult.
        Dim bytResult As Byte() = SHA512.ComputeHash(bytDataToHash)

        ' Declare bytIV(15).  It will hold 128 bits.
        Dim bytIV(15) As Byte

        ' Use For Next to put a specific size (128 bits) of  
        ' bytResult into bytIV.

        ' The 32th To 47th value will put the next 128 bits of  
        ' 512 bits into bytIV.
        For i As Integer = 32 To 47
            ' Shifts the index so that digest byte 32 lands in bytIV(0) and byte 47 lands in
            ' bytIV(15).
            bytIV(i - 32) = bytResult(i)
        Next

        Return bytIV ' Return the IV.
    End Function


    ''' <summary>
    ''' Encrypts or decrypts strInputFile into strOutputFile, with Direction choosing the transform.
    ''' The result is written through a CryptoStream laid over the output file. RijndaelManaged is
    ''' left at its defaults of CBC mode and PKCS7 padding, so a file encrypted here decrypts here
    ''' only with the same key and IV. The streams are kept in the class fields fsInput and
    ''' fsOutput, so the error handler can close them.
    ''' </summary>
    Private Sub DeoffuscaFile(ByVal strInputFile As String, ByVal strOutputFile As String, ByVal bytKey As Byte(), ByVal bytIV As Byte(), ByVal Direction As OffuscAction)
        Try
            fsInput = New FileStream(strInputFile, FileMode.Open, FileAccess.Read) 'aprire il file solo in lettura
            ' OpenOrCreate followed by SetLength(0) empties an existing output file. Without this,
            ' a shorter result would leave old bytes at the end of the file.
            fsOutput = New FileStream(strOutputFile, FileMode.OpenOrCreate, FileAccess.Write)
            fsOutput.SetLength(0) ' Delete Previous Contents
            ' Declared with upper bound 4096, so the array holds 4097 bytes. Each read uses at
            ' most 4096 of them.
            Dim bytBuffer(4096) As Byte ' Holds a block of bytes for processing.
            Dim lngBytesProcessed As Long = 0 ' Running count of bytes processed.
            Dim lngFileLength As Long = fsInput.Length ' The input file's length.
            Dim intBytesInCurrentBlock As Integer ' Current bytes being processed.
            Dim csCryptoStream As CryptoStream = Nothing
            ' Declare your CryptoServiceProvider. 
            Dim cspRijndael As New System.Security.Cryptography.RijndaelManaged
            Select Case Direction
                Case OffuscAction.ActionOffusc
                    csCryptoStream = New CryptoStream(fsOutput, cspRijndael.CreateEncryptor(bytKey, bytIV), CryptoStreamMode.Write)
                Case OffuscAction.ActionDeoffusc
                    csCryptoStream = New CryptoStream(fsOutput, cspRijndael.CreateDecryptor(bytKey, bytIV), CryptoStreamMode.Write)
            End Select
            ' Use While to loop until all of the file is processed.
            While lngBytesProcessed < lngFileLength
                ' Read file with the input filestream.
                intBytesInCurrentBlock = fsInput.Read(bytBuffer, 0, 4096)
                ' Write output file with the cryptostream.
                csCryptoStream.Write(bytBuffer, 0, intBytesInCurrentBlock)
                ' Update lngBytesProcessed
                lngBytesProcessed = lngBytesProcessed + intBytesInCurrentBlock
            End While

            ' Close when done.
            csCryptoStream.Close()
            ' fsOutput was already closed through the CryptoStream, and a second Close on a
            ' FileStream has no effect.
            fsInput.Close()
            fsOutput.Close()

        Catch When Err.Number = 53
            ' Err.Number 53 is the Visual Basic "file not found" code. This branch only shows a
            ' message; the output file is not deleted here.
            MsgBox("Please check to make sure the path And filename" &
            "are correct And if the file exists.",
            MsgBoxStyle.Exclamation, "Invalid Path Or Filename")
        Catch ex As Exception
            ' For every other failure, both streams are closed and the partial output file is
            ' deleted. The message then depends on Direction: a failed decryption is reported as a
            ' wrong password, a failed encryption as an unusable file.
            If fsInput IsNot Nothing Then fsInput.Close()
            If fsOutput IsNot Nothing Then fsOutput.Close()
            If Direction = OffuscAction.ActionDeoffusc Then
                Dim fsDelete As New FileInfo(strOutputFile)
                fsDelete.Delete()
                MsgBox("Please check to make sure that you entered the correct" & "password.", MsgBoxStyle.Exclamation, "Invalid Password")
            Else
                Dim fsDelete As New FileInfo(strOutputFile)
                fsDelete.Delete()
                MsgBox("This file cannot be offuscated.", MsgBoxStyle.Exclamation, "Invalid File")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the REGDIR rows whose three levels equal strLocLiv(0) to strLocLiv(2), so the array
    ''' needs at least three elements. The ds argument is replaced by a new DataSet holding one
    ''' table named REGDIR. The function returns True even when no rows match, and the Boolean
    ''' default False when an exception has been logged.
    ''' </summary>
    Public Function ImportazioneSelectRegProp(ByVal strLocLiv() As String, ByRef ds As DataSet, ByVal strFile As String, ByRef Rpiconnection As SqlClient.SqlConnection) As Boolean
        Dim strSQL As String = ""

        Try
            ' Every value passes through cStrSql, which quotes it and doubles any apostrophes
            ' inside it, before being placed in the statement text.
            strSQL = "SELECT * FROM REGDIR WHERE rd_liv1 = " & cStrSql(strLocLiv(0)) & " And rd_liv2 = " & cStrSql(strLocLiv(1)) & " And rd_liv3 = " & cStrSql(strLocLiv(2))
            AggiungiLogFile(strFileLog, "Sono entrato nella funzione: ImportazioneSelectRegProp, Lancio Query: " & strSQL)
            Dim Sqlcmd As SqlCommand
            Sqlcmd = New SqlCommand(strSQL, Rpiconnection)
            Sqlcmd.CommandType = CommandType.Text
            Dim da As SqlDataAdapter = New SqlDataAdapter(Sqlcmd)
            ds = New DataSet()
            Dim dtb As DataTable = New DataTable("REGDIR")
            ds.Tables.Add(dtb)
            ' Fill opens and closes Rpiconnection itself if it is closed, so this read does not
            ' need an open connection.
            da.Fill(dtb)
            AggiungiLogFile(strFileLog, "Funzione sopra riportata eseguita interamente")
            ImportazioneSelectRegProp = True
        Catch ex As Exception
            AggiungiLogFile(strFileLog, "Errore durante l'esecuzione su funzione ImportazioneSelectRegProp, Errore: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets rd_diput, rd_diptdoc and rd_dipaz on every REGDIR row that matches the three levels.
    ''' The affected-row count is not examined, so True is also returned when no row matches.
    ''' </summary>
    Public Function ImportazioneUpdateRegProp(ByVal strLocLiv() As String, ByVal strOP As String, ByVal strDOC As String, ByVal strFlagAzi As String, ByVal strFile As String, ByRef Rpiconnection As SqlClient.SqlConnection) As Boolean
        Dim strSQL As String = ""
        Try
            strSQL = "UPDATE REGDIR SET rd_diput = " & cStrSql(strOP) & ", rd_diptdoc = " & cStrSql(strDOC) & ", rd_dipaz = " & cStrSql(strFlagAzi) & " WHERE rd_liv1 = " & cStrSql(strLocLiv(0)) & " AND rd_liv2 = " & cStrSql(strLocLiv(1)) & " AND rd_liv3 = " & cStrSql(strLocLiv(2))
            AggiungiLogFile(strFileLog, "Sono entrato nella funzione: ImportazioneUpdateRegProp, Lancio Query: " & strSQL)
            Dim Sqlcmd As SqlCommand
            Dim Result As Integer = 0
            Sqlcmd = New SqlCommand(strSQL, Rpiconnection)
            Sqlcmd.CommandType = CommandType.Text
            ' Allows the update 100 seconds, more than the 30-second default.
            Sqlcmd.CommandTimeout = 100
            Result = Sqlcmd.ExecuteNonQuery
            Sqlcmd.Dispose()
            AggiungiLogFile(strFileLog, "Funzione sopra riportata eseguita interamente")
            ImportazioneUpdateRegProp = True
        Catch ex As Exception
            AggiungiLogFile(strFileLog, "Errore durante l'esecuzione su funzione ImportazioneUpdateRegProp, Errore: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reads REGPROP rows on seven filters: three levels, user, company, document type and property
    ''' name. The matches go into a new DataSet with a table named REGPROP. An empty result still
    ''' returns True, so the caller has to check the row count.
    ''' </summary>
    Public Function ImportazioneSelectWhereRegProp(ByVal strLocLiv() As String, ByVal strUt As String, ByVal strAzi As String, ByVal strTDoc As String, ByVal strNomprop As String, ByRef ds As DataSet, ByVal strFile As String, ByRef NortaliaConnection As SqlClient.SqlConnection) As Boolean
        Dim strSQL As String = ""

        Try
            ' The three levels plus strUt, strAzi, strTDoc and strNomprop together identify a
            ' property row. The update and insert functions below use the same seven values.
            strSQL = "SELECT * FROM REGPROP WHERE rp_liv1 = " & cStrSql(strLocLiv(0)) & " AND rp_liv2 = " & cStrSql(strLocLiv(1)) & " AND rp_liv3 = " & cStrSql(strLocLiv(2)) & " AND rp_idut = " & cStrSql(strUt) & " AND rp_idaz = " & cStrSql(strAzi) & " AND rp_idtdoc = " & cStrSql(strTDoc) & " AND rp_nomprop = " & cStrSql(strNomprop)
            AggiungiLogFile(strFileLog, "Sono entrato nella funzione: ImportazioneSelectWhereRegProp, Comando SQL lanciato: " & strSQL)
            Dim Sqlcmd As SqlCommand
            Sqlcmd = New SqlCommand(strSQL, NortaliaConnection)
            Sqlcmd.CommandType = CommandType.Text
            Dim da As SqlDataAdapter = New SqlDataAdapter(Sqlcmd)
            ds = New DataSet()
            Dim dtb As DataTable = New DataTable("REGPROP")
            ds.Tables.Add(dtb)
            da.Fill(dtb)
            AggiungiLogFile(strFileLog, "Funzione sopra riportata eseguita interamente")
            ImportazioneSelectWhereRegProp = True
        Catch ex As Exception
            AggiungiLogFile(strFileLog, "Errore durante l'esecuzione su funzione ImportazioneSelectWhereRegProp, Errore: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overwrites rp_valprop for the rows matching the same seven filters used by
    ''' ImportazioneSelectWhereRegProp. Note that the new value comes first in the parameter list.
    ''' </summary>
    Public Function ImportazioneUpdateWhereRegProp(ByVal strLocLiv() As String, ByVal strValProp As String, ByVal strUt As String, ByVal strAzi As String, ByVal strTDoc As String, ByVal strNomprop As String, ByVal strFile As String, ByRef Rpiconnection As SqlClient.SqlConnection) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "UPDATE REGPROP SET rp_valprop = " & cStrSql(strValProp) & " WHERE rp_liv1 = " & cStrSql(strLocLiv(0)) & " AND rp_liv2 = " & cStrSql(strLocLiv(1)) & " AND rp_liv3 = " & cStrSql(strLocLiv(2)) & " AND rp_idut = " & cStrSql(strUt) & " AND rp_idaz = " & cStrSql(strAzi) & " AND rp_idtdoc = " & cStrSql(strTDoc) & " AND rp_nomprop = " & cStrSql(strNomprop)
            AggiungiLogFile(strFileLog, "Sono entrato nella funzione: ImportazioneUpdateWhereRegProp, Comando SQL lanciato: " & strSQL)
            Dim Sqlcmd As SqlCommand
            Dim Result As Integer = 0
            Sqlcmd = New SqlCommand(strSQL, Rpiconnection)
            Sqlcmd.CommandType = CommandType.Text
            Sqlcmd.CommandTimeout = 100
            ' ExecuteNonQuery, unlike Fill, throws when Rpiconnection is not open. That exception
            ' is logged, and the function returns False.
            Result = Sqlcmd.ExecuteNonQuery
            Sqlcmd.Dispose()
            AggiungiLogFile(strFileLog, "Funzione sopra riportata eseguita interamente")
            ImportazioneUpdateWhereRegProp = True
        Catch ex As Exception
            AggiungiLogFile(strFileLog, "Errore durante l'esecuzione su funzione ImportazioneUpdateWhereRegProp, Errore: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds one REGPROP row built from the same seven key values plus the value. Any SQL error,
    ''' such as a rejected insert, is logged, and the function returns False.
    ''' </summary>
    Public Function ImportazioneInsertIntoRegProp(ByVal strLocLiv() As String, ByVal strValProp As String, ByVal strUt As String, ByVal strAzi As String, ByVal strTDoc As String, ByVal strNomprop As String, ByVal strFile As String, ByRef Rpiconnection As SqlClient.SqlConnection) As Boolean
        Dim strSQL As String = ""

        Try
            AggiungiLogFile(strFileLog, "Sono entrato nella funzione: ImportazioneInsertIntoRegProp")
            ' The column list puts rp_idtdoc before rp_idaz, and the values follow that same order
            ' (strTDoc, then strAzi). Each value therefore lands in its own column even though the
            ' parameters arrive in a different order.
            strSQL = "INSERT INTO REGPROP (rp_liv1, rp_liv2, rp_liv3, rp_idut, rp_idtdoc, rp_idaz, rp_nomprop, rp_valprop) VALUES (" & cStrSql(strLocLiv(0)) & ", " & cStrSql(strLocLiv(1)) & ", " & cStrSql(strLocLiv(2)) & ", " & cStrSql(strUt) & ", " & cStrSql(strTDoc) & ", " & cStrSql(strAzi) & ", " & cStrSql(strNomprop) & ", " & cStrSql(strValProp) & ")"
            AggiungiLogFile(strFileLog, "Sono entrato nella funzione: ImportazioneInsertIntoRegProp, Comando SQL lanciato: " & strSQL)
            Dim Sqlcmd As SqlCommand
            Dim Result As Integer = 0
            Sqlcmd = New SqlCommand(strSQL, Rpiconnection)
            Sqlcmd.CommandType = CommandType.Text
            Sqlcmd.CommandTimeout = 100
            Result = Sqlcmd.ExecuteNonQuery
            Sqlcmd.Dispose()
            AggiungiLogFile(strFileLog, "Funzione sopra riportata eseguita interamente")
            ImportazioneInsertIntoRegProp = True
        Catch ex As Exception
            AggiungiLogFile(strFileLog, "Errore durante l'esecuzione su funzione ImportazioneInsertIntoRegProp, Errore: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a string into a quoted SQL literal by wrapping it in single quotes and doubling any
    ''' quote inside. For example, O'Neil becomes 'O''Neil'. A Nothing argument passes through
    ''' Replace as Nothing and ends up as ''.
    ''' </summary>
    Public Function cStrSql(ByVal strSql As String) As String
        If IsDBNull(strSql) Then
            strSql = ""
        End If
        strSql = Trim("'" & Replace(strSql, "'", "''") & "'")
        cStrSql = strSql
    End Function

#End Region

    ''' <summary>
    ''' The standard form Dispose. The container is disposed only on an explicit dispose, and the
    ''' base Dispose sits in Finally so it runs even if components.Dispose throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
