''' <summary>The start: fmDownload_Load lists the profiles it finds through the registry.</summary>
Public Class AvvioTests

    <Fact>
    Public Sub Load_ElencaIProfiliDellaCartellaDiInstallazioneEPoiLaSceltaManuale()
        ' Ambiente comes first so the registry and folder are ready, and Risposte comes before the
        ' form so the boxes Load shows are answered; they are disposed in reverse order.
        Using ambiente As New Ambiente, risposte As New Risposte, form As New fmDownload
            ' An empty .CFG still counts as a profile, while LEGGIMI.TXT does not, so three
            ' entries are expected.
            File.WriteAllText(Path.Combine(Ambiente.CartellaInstallazione, "AZ2.CFG"), "")
            File.WriteAllText(Path.Combine(Ambiente.CartellaInstallazione, "LEGGIMI.TXT"), "")
            ' Show runs fmDownload_Load, which fills ComboProfili.
            form.Show()

            Dim voci As String() = form.ComboProfili.Items.Cast(Of Object)().Select(Function(v) v.ToString()).ToArray()
            Assert.Equal(3, voci.Length)
            Assert.Contains("AZ1 [Gestionale - Rel: 1.0], {" & Ambiente.CartellaInstallazione & "}", voci)
            Assert.Contains("AZ2 [Gestionale - Rel: 1.0], {" & Ambiente.CartellaInstallazione & "}", voci)
            Assert.Equal(Ambiente.Manuale, voci(2))
            ' Load selects the first profile.
            Assert.Equal(0, form.ComboProfili.SelectedIndex)
            ' Load takes the runner's own arguments for a profile name that matches none.
            Assert.Contains(risposte.Messaggi, Function(m) m.Contains("profilo passato da riga di comando"))
        End Using
    End Sub

    <Fact>
    Public Sub Load_UnaCartellaDiInstallazioneRimossaNonFermaLaRicerca()
        ' A second Uninstall entry whose InstallLocation does not exist; Load must skip it and
        ' keep listing AZ1.
        Dim chiave As String = Path.Combine(Ambiente.Temporanea, "registry/LocalMachine/software/microsoft/windows/currentversion/uninstall/ntsinformaticabusnet2_is1")
        Directory.CreateDirectory(chiave)
        File.WriteAllText(Path.Combine(chiave, "values.xml"), "<values><value name=""InstallLocation"" type=""string"">" & Ambiente.Temporanea & "/rimossa/</value></values>")
        Try
            Using ambiente As New Ambiente, risposte As New Risposte, form As New fmDownload
                form.Show()

                Assert.Equal({"AZ1 [Gestionale - Rel: 1.0], {" & Ambiente.CartellaInstallazione & "}", Ambiente.Manuale}, form.ComboProfili.Items.Cast(Of Object)().Select(Function(v) v.ToString()).ToArray())
                ' No message naming fmDownload_Load means Load's error handler never ran.
                Assert.DoesNotContain(risposte.Messaggi, Function(m) m.Contains("fmDownload_Load"))
            End Using
        Finally
            ' Removing the key in Finally keeps later tests seeing only the entry the shared
            ' constructor wrote.
            Directory.Delete(chiave, True)
        End Try
    End Sub

    <Fact>
    Public Sub Load_SenzaProfiliLasciaSoloLaSceltaManualeEAvvisa()
        Using ambiente As New Ambiente, risposte As New Risposte, form As New fmDownload
            ' With AZ1.CFG gone, the only file left is not a .CFG, so no profile is found.
            File.Delete(Path.Combine(Ambiente.CartellaInstallazione, "AZ1.CFG"))
            File.WriteAllText(Path.Combine(Ambiente.CartellaInstallazione, "LEGGIMI.TXT"), "")
            form.Show()

            Assert.Equal({Ambiente.Manuale}, form.ComboProfili.Items.Cast(Of Object)().Select(Function(v) v.ToString()).ToArray())
            Assert.Contains(risposte.Messaggi, Function(m) m.Contains("nessun profilo di installazione"))
        End Using
    End Sub

End Class
