' Rebuilds the help-menu rows in MENUPOP and the reseller reference rows in REGEDIT, and imports
' registry options from package files, all through a SqlConnection the caller passes in. Each
' method runs its statements one after another and writes every query to strFileLog through
' AggiungiLogFile before running it. On any exception a method shows a message box, logs the error
' and sets lbComponenti to "Errore". Its Finally block then sets the cursor back to the arrow. No
' transaction wraps the statements, so a failure partway leaves the earlier deletes and inserts
' committed. The profile string ProfiloInst reaches the stored values either as a query parameter
' or as a suffix on the menu parameters.
Imports System.Data.SqlClient
Partial Public Class fmDownload
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the menu branch with MnLiv1 '99'. It deletes that branch, then inserts one level-1
    ''' root row (MnLiv2 '00') and eleven level-2 children numbered '01' to '11'. Each child stores
    ''' the program to launch in MnProgr and its argument in MnParam. Every statement is a separate
    ''' command on the same connection, so the connection must already be open when this is called.
    ''' </summary>
    Private Sub CreaMenùAiuto(ProfiloInst As String, NortaliaConnection As SqlConnection)
        Dim MyQuery As String = ""
        Dim RecordCount As Integer = 0
        Dim cmd As SqlCommand
        Dim ParametroEseguibile As String = ""
        Try
            'CREAZIONE MENU AIUTO
            MyQuery = "DELETE From MENUPOP WHERE MENUPOP.MnLiv1='99'"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            ' The affected-row count is stored but never checked, so an insert that adds no row
            ' goes unnoticed.
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('1','99','00','00','Aiuto','SUBM99900',' ',' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            ' UCase makes the test case-insensitive, so "business" and "Business" both count as
            ' the default profile and get no profile suffix.
            If UCase(ProfiloInst) = "BUSINESS" Then
                ParametroEseguibile = " "
            Else
                ' This first child uses ". " before the profile, not a keyword. For example,
                ' profile "Prova" stores ". Prova", while BUSINESS stores a single space, like the
                ' ' ' placeholders in the other text columns.
                ParametroEseguibile = ". " & ProfiloInst
            End If
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('2','99','01','00','Visita il Sito Web','AiutoNET',@Param,' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            ' AddWithValue infers the parameter type from the .NET String, so it is sent as
            ' nvarchar whatever the column type is.
            cmd.Parameters.AddWithValue("@Param", ParametroEseguibile)
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            ' The same pattern repeats for each AiutoNET child: a keyword alone for BUSINESS,
            ' otherwise the keyword, a space and the profile. For example, "Prova" gives
            ' "RPIUPDATER Prova" here and "INFO Prova" for entry '03'.
            If UCase(ProfiloInst) = "BUSINESS" Then
                ParametroEseguibile = "RPIUPDATER"
            Else
                ParametroEseguibile = "RPIUPDATER " & ProfiloInst
            End If
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('2','99','02','00','Aggiornamento automatico WEB','AiutoNET',@Param,' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            cmd.Parameters.AddWithValue("@Param", ParametroEseguibile)
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            If UCase(ProfiloInst) = "BUSINESS" Then
                ParametroEseguibile = "INFO"
            Else
                ParametroEseguibile = "INFO " & ProfiloInst
            End If
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('2','99','03','00','Informazioni sulla sessione','AiutoNET',@Param,' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            cmd.Parameters.AddWithValue("@Param", ParametroEseguibile)
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            If UCase(ProfiloInst) = "BUSINESS" Then
                ParametroEseguibile = "EMAIL"
            Else
                ParametroEseguibile = "EMAIL " & ProfiloInst
            End If
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('2','99','04','00','Scrivi all''assistenza','AiutoNET',@Param,' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 100
            cmd.Parameters.AddWithValue("@Param", ParametroEseguibile)
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            If UCase(ProfiloInst) = "BUSINESS" Then
                ParametroEseguibile = "MANU"
            Else
                ParametroEseguibile = "MANU " & ProfiloInst
            End If
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('2','99','05','00','Sfoglia cart. manuali sul WEB','AiutoNET',@Param,' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            cmd.Parameters.AddWithValue("@Param", ParametroEseguibile)
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            If UCase(ProfiloInst) = "BUSINESS" Then
                ParametroEseguibile = "PERS"
            Else
                ParametroEseguibile = "PERS " & ProfiloInst
            End If
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('2','99','06','00','Sfoglia cartella stampe pers.','AiutoNET',@Param,' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            cmd.Parameters.AddWithValue("@Param", ParametroEseguibile)
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            If UCase(ProfiloInst) = "BUSINESS" Then
                ParametroEseguibile = "LOCAL"
            Else
                ParametroEseguibile = "LOCAL " & ProfiloInst
            End If
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('2','99','07','00','Sfoglia cartella di inst.','AiutoNET',@Param,' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            cmd.Parameters.AddWithValue("@Param", ParametroEseguibile)
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            If UCase(ProfiloInst) = "BUSINESS" Then
                ParametroEseguibile = "ASC"
            Else
                ParametroEseguibile = "ASC " & ProfiloInst
            End If
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('2','99','08','00','Sfoglia cartella ASC','AiutoNET',@Param,' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            cmd.Parameters.AddWithValue("@Param", ParametroEseguibile)
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            If UCase(ProfiloInst) = "BUSINESS" Then
                ParametroEseguibile = "LAN"
            Else
                ParametroEseguibile = "LAN " & ProfiloInst
            End If
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('2','99','09','00','Sfoglia cart. install. Server','AiutoNET',@Param,' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            cmd.Parameters.AddWithValue("@Param", ParametroEseguibile)
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            ' The '10' entry gets a fixed single space whatever the profile, so ProfiloInst does
            ' not affect it.
            ParametroEseguibile = " "
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('2','99','10','00','Teleassistenza','TeamViewerQS_it-idYOUR_MODULE_ID',@Param,' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            cmd.Parameters.AddWithValue("@Param", ParametroEseguibile)
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
            ' The last entry passes ProfiloInst unchanged, with no BUSINESS special case, so for
            ' the default profile the stored value is the profile text itself.
            ParametroEseguibile = ProfiloInst
            MyQuery = "INSERT INTO MENUPOP (MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, MnCaption, MnNomtabella, MnLungcodice, MnLungdescr, MnCodstringa, MnSw, MnChlocdit ) VALUES ('2','99','11','00','Aggiorna chiave di attivazione','NortaliaAttivaChiaveNET',@Param,' ',' ',0,5,'S','Business','N')"
            AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 1000
            cmd.Parameters.AddWithValue("@Param", ParametroEseguibile)
            RecordCount = cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As Exception
            ' The exception message is shown and logged. Rows inserted before the failure stay in
            ' MENUPOP.
            MessageBox.Show("Errore durante l'esecuzione del processo nella funzione CreaMenùaiuto, Errore: " & ex.Message & ", contattare assistenza tecnica area Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
            lbComponenti.Text = "Errore"
            AggiungiLogFile(strFileLog, Now() & "Errore durante l'esecuzione del processo nella funzione CreaMenùaiuto, Errore: " & ex.Message)
        Finally
            ' This runs on both success and failure, so the arrow cursor comes back even when a
            ' query throws.
            Cursor = Cursors.Arrow
        End Try
    End Sub

    ''' <summary>
    ''' For every distinct PC name found in REGEDIT, deletes ten 'ActKey' properties for user '*',
    ''' software 'Business' and profile ProfiloInst, then inserts the same ten properties with fixed
    ''' values. Deleting before inserting leaves exactly one row per property per PC after each run.
    ''' For example, two PC names give two deletes and twenty inserts.
    ''' </summary>
    Private Sub CreaRifRivenditore(ProfiloInst As String, NortaliaConnection As SqlConnection)
        Dim MyQuery As String = ""
        Dim RecordCount As Integer = 0
        Dim Command, cmd As SqlCommand
        Dim ParametroEseguibile As String = ""
        Dim MyAdapter As SqlDataAdapter
        Dim MyDataSet As DataSet
        Dim MyDataTable As DataTable
        Try
            AggiungiLogFile(strFileLog, Now() & " : Caricamento Riferimenti a Chaive Rivenditore, ATTENDERE !!!!!")
            ' The status text is set and the bar refreshed, then DoEvents lets the form repaint
            ' before the loop, which runs many statements.
            StBar.Items("ToolStripStatusLabel").Text = "Caricamento Riferimenti a Chaive Rivenditore, ATTENDERE !!!!!"
            StBar.Refresh()
            Application.DoEvents()
            ' DISTINCT runs over the whole table with no profile filter. PCs that only have rows
            ' for another profile therefore also get rows for ProfiloInst.
            MyQuery = "SELECT DISTINCT REGEDIT.re_pc FROM REGEDIT"
            AggiungiLogFile(strFileLog, Now() & " :  lancio la Query SQL: " & MyQuery)
            cmd = New SqlCommand(MyQuery, NortaliaConnection)
            cmd.CommandType = CommandType.Text
            MyAdapter = New SqlDataAdapter(cmd)
            MyDataSet = New DataSet()
            MyDataTable = New DataTable("MiaTabellaDB")
            MyDataSet.Tables.Add(MyDataTable)
            ' Fill opens and closes the connection itself if it is closed. The ExecuteNonQuery
            ' calls in the loop, however, need it open.
            MyAdapter.Fill(MyDataTable)
            ' When REGEDIT has no rows at all, nothing is deleted or inserted and only the cleanup
            ' below runs.
            If MyDataTable.Rows.Count > 0 Then
                For Each R As DataRow In MyDataTable.Rows
                    ' R("re_pc") is an Object that Trim converts to a string. A NULL re_pc would
                    ' raise a conversion exception, and the Catch would then stop the remaining
                    ' PCs.
                    AggiungiLogFile(strFileLog, Now() & " :  Processo il nome PC: " & Trim(R("re_pc")))
                    ' These ten property names must stay in step with the ten inserts that follow.
                    ' A property inserted but not listed here would gain a duplicate row on each
                    ' run.
                    MyQuery = "DELETE FROM REGEDIT WHERE (((REGEDIT.re_pc)=@Pc) AND ((REGEDIT.re_user)='*') AND ((REGEDIT.re_software)='Business') AND ((REGEDIT.re_profil)=@Profilo) AND ((REGEDIT.re_detail)='ActKey') AND ((REGEDIT.re_nomprop)='CittaRiv' Or (REGEDIT.re_nomprop)='EmailRiv' Or (REGEDIT.re_nomprop)='IndirRiv' Or (REGEDIT.re_nomprop)='NomeRiv' Or (REGEDIT.re_nomprop)='TelRiv' Or (REGEDIT.re_nomprop)='NomeProcRiv' Or (REGEDIT.re_nomprop)='WebRiv' Or (REGEDIT.re_nomprop)='EmailRivAssistenza' Or (REGEDIT.re_nomprop)='ProductType' Or (REGEDIT.re_nomprop)='LogoRivAbout'))"
                    AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
                    Command = New SqlCommand(MyQuery, NortaliaConnection)
                    Command.CommandType = CommandType.Text
                    Command.CommandTimeout = 1000
                    ' The name is trimmed before it is sent. SQL Server ignores trailing blanks
                    ' when comparing with =, so rows whose stored name has trailing spaces still
                    ' match.
                    Command.Parameters.AddWithValue("@Pc", Trim(R("re_pc")))
                    Command.Parameters.AddWithValue("@Profilo", ProfiloInst)
                    RecordCount = Command.ExecuteNonQuery()
                    Command.Dispose()
                    ' Only @Pc and @Profilo vary. The property names and their values are literals
                    ' in the SQL text, so every PC gets identical reseller data.
                    MyQuery = "INSERT INTO REGEDIT (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop) VALUES (@Pc, '*', 'Business', @Profilo, 'ActKey', 'CittaRiv', '00000 - Citta Esempio')"
                    AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
                    Command = New SqlCommand(MyQuery, NortaliaConnection)
                    Command.CommandType = CommandType.Text
                    Command.CommandTimeout = 1000
                    Command.Parameters.AddWithValue("@Pc", Trim(R("re_pc")))
                    Command.Parameters.AddWithValue("@Profilo", ProfiloInst)
                    RecordCount = Command.ExecuteNonQuery()
                    Command.Dispose()
                    MyQuery = "INSERT INTO REGEDIT (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop) VALUES (@Pc, '*', 'Business', @Profilo, 'ActKey', 'EmailRiv', 'assistenza@rivenditore.example')"
                    AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
                    Command = New SqlCommand(MyQuery, NortaliaConnection)
                    Command.CommandType = CommandType.Text
                    Command.CommandTimeout = 10000
                    Command.Parameters.AddWithValue("@Pc", Trim(R("re_pc")))
                    Command.Parameters.AddWithValue("@Profilo", ProfiloInst)
                    RecordCount = Command.ExecuteNonQuery()
                    Command.Dispose()
                    MyQuery = "INSERT INTO REGEDIT (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop) VALUES (@Pc, '*', 'Business', @Profilo, 'ActKey', 'IndirRiv', 'Via Esempio, 1')"
                    AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
                    Command = New SqlCommand(MyQuery, NortaliaConnection)
                    Command.CommandType = CommandType.Text
                    Command.CommandTimeout = 1000
                    Command.Parameters.AddWithValue("@Pc", Trim(R("re_pc")))
                    Command.Parameters.AddWithValue("@Profilo", ProfiloInst)
                    RecordCount = Command.ExecuteNonQuery()
                    Command.Dispose()
                    MyQuery = "INSERT INTO REGEDIT (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop) VALUES (@Pc, '*', 'Business', @Profilo, 'ActKey', 'NomeRiv', 'Rivenditore Esempio S.r.l.')"
                    AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
                    Command = New SqlCommand(MyQuery, NortaliaConnection)
                    Command.CommandType = CommandType.Text
                    Command.CommandTimeout = 1000
                    Command.Parameters.AddWithValue("@Pc", Trim(R("re_pc")))
                    Command.Parameters.AddWithValue("@Profilo", ProfiloInst)
                    RecordCount = Command.ExecuteNonQuery()
                    Command.Dispose()
                    MyQuery = "INSERT INTO REGEDIT (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop) VALUES (@Pc, '*', 'Business', @Profilo, 'ActKey', 'TelRiv', 'Telefono: 000 0000000 - Fax 000 0000001')"
                    AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
                    Command = New SqlCommand(MyQuery, NortaliaConnection)
                    Command.CommandType = CommandType.Text
                    Command.CommandTimeout = 1000
                    Command.Parameters.AddWithValue("@Pc", Trim(R("re_pc")))
                    Command.Parameters.AddWithValue("@Profilo", ProfiloInst)
                    RecordCount = Command.ExecuteNonQuery()
                    Command.Dispose()
                    MyQuery = "INSERT INTO REGEDIT (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop) VALUES (@Pc, '*', 'Business', @Profilo, 'ActKey', 'NomeProcRiv', 'Business')"
                    AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
                    Command = New SqlCommand(MyQuery, NortaliaConnection)
                    Command.CommandType = CommandType.Text
                    Command.CommandTimeout = 1000
                    Command.Parameters.AddWithValue("@Pc", Trim(R("re_pc")))
                    Command.Parameters.AddWithValue("@Profilo", ProfiloInst)
                    RecordCount = Command.ExecuteNonQuery()
                    Command.Dispose()
                    MyQuery = "INSERT INTO REGEDIT (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop) VALUES (@Pc, '*', 'Business', @Profilo, 'ActKey', 'WebRiv', 'www.rivenditore.example')"
                    AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
                    Command = New SqlCommand(MyQuery, NortaliaConnection)
                    Command.CommandType = CommandType.Text
                    Command.CommandTimeout = 1000
                    Command.Parameters.AddWithValue("@Pc", Trim(R("re_pc")))
                    Command.Parameters.AddWithValue("@Profilo", ProfiloInst)
                    RecordCount = Command.ExecuteNonQuery()
                    Command.Dispose()
                    MyQuery = "INSERT INTO REGEDIT (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop) VALUES (@Pc, '*', 'Business', @Profilo, 'ActKey', 'EmailRivAssistenza', 'assistenza@rivenditore.example')"
                    AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
                    Command = New SqlCommand(MyQuery, NortaliaConnection)
                    Command.CommandType = CommandType.Text
                    Command.CommandTimeout = 1000
                    Command.Parameters.AddWithValue("@Pc", Trim(R("re_pc")))
                    Command.Parameters.AddWithValue("@Profilo", ProfiloInst)
                    RecordCount = Command.ExecuteNonQuery()
                    Command.Dispose()
                    ' ProductType is stored as the single letter 'X' for every PC and profile.
                    MyQuery = "INSERT INTO REGEDIT (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop) VALUES (@Pc, '*', 'Business', @Profilo, 'ActKey', 'ProductType', 'X')"
                    AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
                    Command = New SqlCommand(MyQuery, NortaliaConnection)
                    Command.CommandType = CommandType.Text
                    Command.CommandTimeout = 1000
                    Command.Parameters.AddWithValue("@Pc", Trim(R("re_pc")))
                    Command.Parameters.AddWithValue("@Profilo", ProfiloInst)
                    RecordCount = Command.ExecuteNonQuery()
                    Command.Dispose()
                    MyQuery = "INSERT INTO REGEDIT (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop) VALUES (@Pc, '*', 'Business', @Profilo, 'ActKey', 'LogoRivAbout', 'logo_rivenditore_about.jpg')"
                    AggiungiLogFile(strFileLog, Now() & " : Lancio Query SQL: " & MyQuery)
                    Command = New SqlCommand(MyQuery, NortaliaConnection)
                    Command.CommandType = CommandType.Text
                    Command.CommandTimeout = 1000
                    Command.Parameters.AddWithValue("@Pc", Trim(R("re_pc")))
                    Command.Parameters.AddWithValue("@Profilo", ProfiloInst)
                    RecordCount = Command.ExecuteNonQuery()
                    Command.Dispose()
                Next
            End If
            ' The adapter, command, table and data set are released only on this success path. The
            ' Catch block does not dispose them.
            MyAdapter.Dispose()
            cmd.Dispose()
            cmd = Nothing
            MyDataTable.Clear()
            MyDataTable = Nothing
            MyDataSet.Clear()
            MyDataSet = Nothing
        Catch ex As Exception
            MessageBox.Show("Errore durante l'esecuzione del processo nella funzione CreaRifRivenditore, Errore: " & ex.Message & ", contattare assistenza tecnica area Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
            AggiungiLogFile(strFileLog, Now() & " Errore durante l'esecuzione del processo nella funzione CreaRifRivenditore, Errore: " & ex.Message)
            lbComponenti.Text = "Errore"
        Finally
            Cursor = Cursors.Arrow
        End Try
    End Sub

    ''' <summary>
    ''' Imports the registry options of the REGISTRO packages from their plain files in the
    ''' installation folder, one option a line: liv1;liv2;liv3;diput;diptdoc;dipaz;idut;idaz;idtdoc;nomprop;valprop.
    ''' The REGDIR flags are set where that row exists; the REGPROP value is updated, or inserted.
    ''' </summary>
    Private Sub CaricaOpzioniRegistro(ProfiloInst As String, NortaliaConnection As SqlConnection)
        Dim strFile As String
        Dim campi() As String
        Dim strLocLiv() As String
        Dim ds As DataSet = Nothing
        Try
            ' Only packages whose Modulo equals "REGISTRO", ignoring case, are imported. All other
            ' packages in Pacchetti are skipped.
            For Each Pacchetto As ArrayPacchetti In Pacchetti
                If UCase(Pacchetto.Modulo) = "REGISTRO" Then
                    ' The package file name is resolved against strCartellaInstallazione. If
                    ' Pacchetto.File is already an absolute path, Path.Combine returns it
                    ' unchanged.
                    strFile = IO.Path.Combine(strCartellaInstallazione, Pacchetto.File)
                    AggiungiLogFile(strFileLog, Now() & " : Importazione opzioni di registro dal file: " & strFile)
                    ' ReadAllLines loads the whole file at once. A missing file throws, and the
                    ' Catch then stops the import of every later package as well.
                    For Each strRiga As String In IO.File.ReadAllLines(strFile)
                        ' Empty lines and lines of only spaces are skipped and need no fields.
                        If Trim(strRiga) <> "" Then
                            ' Split does no quoting, so a value containing ';' moves every later
                            ' field. A line with fewer than eleven fields (indices 0 to 10) raises
                            ' an index exception that ends the whole import. For example,
                            ' "A;B;C;S;N;S;u;a;t;Prop;Val" gives the levels A, B and C, the three
                            ' flags S, N and S, the keys u, a, t and Prop, and the value Val.
                            campi = Split(strRiga, ";")
                            ' The first three fields form the level key passed to both select
                            ' helpers below.
                            strLocLiv = New String() {campi(0), campi(1), campi(2)}
                            ' AndAlso means ds.Tables(0) is read only after the select returns
                            ' True. ds is declared Nothing here, so reading it after a failed
                            ' select would throw. When no row matches the levels, the three flags
                            ' are not written and no row is created for them.
                            If ImportazioneSelectRegProp(strLocLiv, ds, strFile, NortaliaConnection) AndAlso ds.Tables(0).Rows.Count > 0 Then
                                ImportazioneUpdateRegProp(strLocLiv, campi(3), campi(4), campi(5), strFile, NortaliaConnection)
                            End If
                            ' The second select narrows the level key by the four fields at
                            ' indices 6 to 9 and reuses the same ds. Its result decides between
                            ' the update and the insert below.
                            If ImportazioneSelectWhereRegProp(strLocLiv, campi(6), campi(7), campi(8), campi(9), ds, strFile, NortaliaConnection) Then
                                ' A matching row gets campi(10) as its new value, while no match
                                ' inserts a new row. Repeating a line in a file therefore updates
                                ' the row rather than adding a second one.
                                If ds.Tables(0).Rows.Count > 0 Then
                                    ImportazioneUpdateWhereRegProp(strLocLiv, campi(10), campi(6), campi(7), campi(8), campi(9), strFile, NortaliaConnection)
                                Else
                                    ImportazioneInsertIntoRegProp(strLocLiv, campi(10), campi(6), campi(7), campi(8), campi(9), strFile, NortaliaConnection)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' One bad line or file stops everything after it. Options imported earlier stay in the
            ' database.
            MessageBox.Show("Errore durante l'esecuzione del processo nella funzione CaricaOpzioniRegistro, Errore: " & ex.Message & ", contattare assistenza tecnica area Nortalia.", "Errore FenleLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
            AggiungiLogFile(strFileLog, Now() & " Errore durante l'esecuzione del processo nella funzione CaricaOpzioniRegistro, Errore: " & ex.Message)
            lbComponenti.Text = "Errore"
        Finally
            Cursor = Cursors.Arrow
        End Try
    End Sub
End Class
