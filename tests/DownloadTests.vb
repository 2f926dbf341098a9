''' <summary>Avvia Download: the update job behind cmdScaricaFile, on the form as the program builds it.</summary>
Public Class DownloadTests

    ''' <summary>
    ''' Show runs Load, which selects AZ1; the click then starts the whole job, and Risposte answers
    ''' each window it opens.
    ''' </summary>
    Private Shared Sub AvviaDownload(form As fmDownload)
        form.Show()
        form.cmdScaricaFile.PerformClick()
    End Sub

    Private Shared Function Installati() As String()
        ' Sorted names let tests compare the installation folder with one exact array.
        Return Directory.GetFiles(Ambiente.CartellaInstallazione).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function

    ''' <summary>The sample rows as they were: no procedure of the server step has run.</summary>
    Private Shared Sub DatabaseIntatto(ambiente As Ambiente)
        ' These are the starting values of sample.sql: two branch 99 rows, one ActKey row, two
        ' properties.
        Assert.Equal("2", ambiente.Valore("SELECT COUNT(*) FROM MENUPOP WHERE MnLiv1 = '99'"))
        Assert.Equal("1", ambiente.Valore("SELECT COUNT(*) FROM REGEDIT WHERE re_detail = 'ActKey'"))
        Assert.Equal("StampaDiretta=0,Anteprima=1", ambiente.Valore("SELECT group_concat(rp_nomprop || '=' || rp_valprop) FROM REGPROP"))
        ' In the sample every database has both flags on, so no database has either flag off.
        Assert.Equal("0", ambiente.Valore("SELECT COUNT(*) FROM sys.databases WHERE is_auto_close_on = 0 OR is_auto_shrink_on = 0"))
    End Sub

    <Fact>
    Public Sub ConProseguiCaricaIComponentiEAggiornaIlDatabase()
        Using ambiente As New Ambiente, risposte As New Risposte, form As New fmDownload
            ambiente.AvviaStandIn()
            ' The lower-case extension checks that the profile is still found.
            File.Move(Path.Combine(Ambiente.CartellaInstallazione, "AZ1.CFG"), Path.Combine(Ambiente.CartellaInstallazione, "AZ1.cfg"))
            AvviaDownload(form)

            For Each nome As String In {"FLXCOMP1.DLL", "LEGGIMI.TXT", "OPZIONI.REG"}
                ' Each installed file must match, byte for byte, its copy in stubs/web/originali
                ' rather than the file the site serves.
                Assert.Equal(File.ReadAllBytes(Path.Combine(Ambiente.Radice, "stubs/web/originali", nome)), File.ReadAllBytes(Path.Combine(Ambiente.CartellaInstallazione, nome)))
            Next
            Assert.Equal("Aggiornamento completato", form.ToolStripStatusLabel.Text)
            Assert.Equal(3, nVarNumeroLocaleFileDownload)
            Assert.Contains(";Password=segreta", sAdoConnect)
            ' Branch 99 is rebuilt as 12 rows, and row 11 holds the profile name, as in
            ' CreaMenùAiuto's test.
            Assert.Equal("12 AZ1", ambiente.Valore("SELECT COUNT(*) || ' ' || MAX(CASE MnLiv2 WHEN '11' THEN MnParam END) FROM MENUPOP WHERE MnLiv1 = '99'"))
            ' Two PCs with ten rows each give 20, as in CreaRifRivenditore's test.
            Assert.Equal("20", ambiente.Valore("SELECT COUNT(*) FROM REGEDIT WHERE re_detail = 'ActKey' AND re_profil = 'AZ1'"))
            ' Only DITTA3 keeps its flags on, matching SettaDB's test.
            Assert.Equal("DITTA3", ambiente.Valore("SELECT group_concat(name) FROM sys.databases WHERE is_auto_close_on = 1 OR is_auto_shrink_on = 1"))
            Assert.Equal("S N S", ambiente.Valore("SELECT rd_diput || ' ' || rd_diptdoc || ' ' || rd_dipaz FROM REGDIR WHERE rd_liv1 = 'BSVEBOLL'"))
            Assert.Equal("StampaDiretta=1,Anteprima=1,CopieStampa=2", ambiente.Valore("SELECT group_concat(rp_nomprop || '=' || rp_valprop) FROM REGPROP"))
        End Using
    End Sub

    <Fact>
    Public Sub AnnullatoDopoIlDownloadNonScriveNulla()
        ' Annulla answers fmBrowser with cmdAnnulla after the download, and Yes answers the boxes
        ' that follow.
        Using ambiente As New Ambiente, risposte As New Risposte With {.Annulla = True, .Risposta = DialogResult.Yes}, form As New fmDownload
            ambiente.AvviaStandIn()
            AvviaDownload(form)

            Assert.True(bNonProseguiAgg)
            ' The package reached the download folder, but nothing was copied into the
            ' installation folder and the database kept its sample rows.
            Assert.True(File.Exists(Path.Combine(Ambiente.CartellaDownload, "FLXCOMP1.DLL")))
            Assert.Equal({"AZ1.CFG"}, Installati())
            DatabaseIntatto(ambiente)
        End Using
    End Sub

    <Fact>
    Public Sub UnPacchettoMancanteSulSitoFermaTuttoPrimaDelServer()
        Using ambiente As New Ambiente, risposte As New Risposte, form As New fmDownload
            ambiente.AvviaStandIn()
            ' Removing one package from the served copy makes its download fail before anything is
            ' installed.
            File.Delete(Path.Combine(ambiente.CartellaWeb, "LEGGIMI.TXT"))
            AvviaDownload(form)

            Assert.True(bVarSemaforoDownloadTerminatoAnomalo)
            Assert.Contains(risposte.Messaggi, Function(m) m.Contains("download") AndAlso m.Contains("LEGGIMI.TXT"))
            Assert.Equal({"AZ1.CFG"}, Installati())
            DatabaseIntatto(ambiente)
        End Using
    End Sub

    <Fact>
    Public Sub UnPacchettoNonDecifrabileFermaIlCaricamentoPrimaDelDatabase()
        Using ambiente As New Ambiente, risposte As New Risposte, form As New fmDownload
            ambiente.AvviaStandIn()
            ' Ten zero bytes replace the package; FLXCOMP1.DLL is already installed when loading
            ' stops.
            File.WriteAllBytes(Path.Combine(ambiente.CartellaWeb, "LEGGIMI.TXT"), New Byte(9) {})
            AvviaDownload(form)

            Assert.Equal("Errore", form.lbComponenti.Text)
            Assert.Equal({"AZ1.CFG", "FLXCOMP1.DLL"}, Installati())
            DatabaseIntatto(ambiente)
        End Using
    End Sub

    <Fact>
    Public Sub SenzaProfiloSelezionatoAvvisaENonScarica()
        Using ambiente As New Ambiente, risposte As New Risposte, form As New fmDownload
            form.Show()
            ' Clears the selection Load made.
            form.ComboProfili.SelectedIndex = -1
            form.cmdScaricaFile.PerformClick()

            Assert.Contains(risposte.Messaggi, Function(m) m.Contains("nessun profilo selezionato"))
            ' The download folder is never created.
            Assert.False(Directory.Exists(Ambiente.CartellaDownload))
        End Using
    End Sub

    <Fact>
    Public Sub UnaChiaveMancanteNelCfgAvvisaENonScarica()
        Using ambiente As New Ambiente, risposte As New Risposte, form As New fmDownload
            ' The profile has no Password line, so the key check stops the job before any
            ' download.
            File.WriteAllText(Path.Combine(Ambiente.CartellaInstallazione, "AZ1.CFG"), "Server=127.0.0.1" & vbCrLf & "Database=GESTIONALE" & vbCrLf & "Utente=sa" & vbCrLf)
            AvviaDownload(form)

            Assert.Contains(risposte.Messaggi, Function(m) m.Contains("mancano Server, Database, Utente o Password"))
            Assert.False(Directory.Exists(Ambiente.CartellaDownload))
        End Using
    End Sub

End Class
