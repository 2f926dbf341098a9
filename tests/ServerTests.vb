''' <summary>The server step's own procedures, on a real SqlConnection to the SQL Server stand-in.</summary>
Public Class ServerTests

    <Fact>
    Public Sub SettaDB_SpegneAutoCloseEAutoShrinkDelDatabaseEDelleAziendeSqlOleDb()
        ' These tests call the server step's procedures directly, without a download.
        Using ambiente As New Ambiente, form As New fmDownload
            ambiente.AvviaStandIn()
            Using c As SqlConnection = ambiente.Connessione()
                ' SettaDB receives the profile, an open connection and the database name; the
                ' connection is closed after the call.
                Ambiente.Chiama(form, "SettaDB", "AZ1", c, "GESTIONALE")
            End Using

            Dim flag As DataTable = ambiente.Leggi("SELECT name, is_auto_close_on, is_auto_shrink_on FROM sys.databases ORDER BY name")
            ' GESTIONALE, DITTA1 and DITTA2 get both flags off; DITTA3 keeps the values it has in
            ' the sample.
            Assert.Equal({"DITTA1 0 0", "DITTA2 0 0", "DITTA3 1 1", "GESTIONALE 0 0"}, flag.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub CreaMenùAiuto_RicreaIlRamo99ConIParametriDelProfilo()
        Using ambiente As New Ambiente, form As New fmDownload
            ambiente.AvviaStandIn()
            Dim menu As String = "SELECT MnLivello || MnLiv2 || ':' || MnParam FROM MENUPOP WHERE MnLiv1 = '99' ORDER BY MnLiv2"
            ' Each case pairs a profile with the suffix expected in the parameters: BUSINESS gives
            ' "201: " and "202:RPIUPDATER", while AZ1 gives "201:. AZ1" and "202:RPIUPDATER AZ1";
            ' in both cases row 211 holds the profile name.
            For Each caso As String() In {New String() {"BUSINESS", ""}, New String() {"AZ1", " AZ1"}}
                Using c As SqlConnection = ambiente.Connessione()
                    Ambiente.Chiama(form, "CreaMenùAiuto", caso(0), c)
                End Using
                Dim p As String = caso(1)
                Assert.Equal({"100: ", "201:" & If(p = "", " ", "." & p), "202:RPIUPDATER" & p, "203:INFO" & p, "204:EMAIL" & p, "205:MANU" & p, "206:PERS" & p, "207:LOCAL" & p, "208:ASC" & p, "209:LAN" & p, "210: ", "211:" & caso(0)},
                             ambiente.Leggi(menu).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToArray())
            Next
            ' Branch 01 keeps its two rows, so only branch 99 is rebuilt.
            Assert.Equal("2", ambiente.Valore("SELECT COUNT(*) FROM MENUPOP WHERE MnLiv1 = '01'"))
        End Using
    End Sub

    <Fact>
    Public Sub CreaRifRivenditore_DaDieciRigheAOgniPcSottoIlNomeSenzaSpaziAncheRipetuto()
        Using ambiente As New Ambiente, form As New fmDownload
            ambiente.AvviaStandIn()
            ' A second call must leave the row count unchanged rather than add rows.
            For volta As Integer = 1 To 2
                Using c As SqlConnection = ambiente.Connessione()
                    Ambiente.Chiama(form, "CreaRifRivenditore", "AZ1", c)
                End Using
            Next

            Dim righe As DataTable = ambiente.Leggi("SELECT re_pc, COUNT(*), COUNT(DISTINCT re_nomprop) FROM REGEDIT WHERE re_detail = 'ActKey' AND re_user = '*' AND re_software = 'Business' AND re_profil = 'AZ1' GROUP BY re_pc ORDER BY re_pc")
            ' Each of the two PCs gets ten rows, each with a different property name.
            Assert.Equal({"PC01 10 10", "PC02 10 10"}, righe.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub UnaQueryCheFallisceMostraLErroreEScriveErrore()
        Using ambiente As New Ambiente, risposte As New Risposte, form As New fmDownload
            ambiente.AvviaStandIn()
            Using c As SqlConnection = ambiente.Connessione()
                ' Without AZIENDE the procedure's query fails; the error must be shown with the
                ' procedure and table names, and lbComponenti must read Errore.
                Using drop As New SqlCommand("DROP TABLE AZIENDE", c)
                    drop.ExecuteNonQuery()
                End Using
                Ambiente.Chiama(form, "SettaDB", "AZ1", c, "GESTIONALE")
            End Using

            Assert.Equal("Errore", form.lbComponenti.Text)
            Assert.Contains(risposte.Messaggi, Function(m) m.Contains("funzione SettaDB") AndAlso m.Contains("AZIENDE"))
        End Using
    End Sub

End Class
