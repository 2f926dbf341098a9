''' <summary>
''' Dialog that asks whether the update should continue, records the answer in the shared flag
''' bNonProseguiAgg and then closes itself.
''' </summary>
Public Class fmBrowser

    Private Sub cmdProsegui_Click(sender As Object, e As EventArgs) Handles cmdProsegui.Click

        ' Explicitly reset, because the module-level flag may still be True from an earlier
        ' choice.
        bNonProseguiAgg = False

        Me.Close()

    End Sub

    Private Sub cmdAnnulla_Click(sender As Object, e As EventArgs) Handles cmdAnnulla.Click

        Dim ior As DialogResult

        ior = MessageBox.Show("Sei sicuro di voler Abbandonare l'aggiornamento al gestionale DORLEZO?",
                          "Conferma proseguo aggiornamento",
                          MessageBoxButtons.YesNo,
                          MessageBoxIcon.Question,
                          MessageBoxDefaultButton.Button2)

        ' No is the default button, so pressing Enter keeps the update.
        If ior = DialogResult.Yes Then
            ' Set before Close so that the flag already holds the answer when the form closes; a
            ' No answer leaves the form open.
            bNonProseguiAgg = True
            Me.Close()
        End If


    End Sub

    ''' <summary>
    ''' Load handler has no body, so opening the form performs no setup.
    ''' </summary>
    Private Sub fmBrowser_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '--------------------------------------------------------------------
        ' 01-06-2022 routine non utilizzata
        '--------------------------------------------------------------------

    End Sub

End Class
