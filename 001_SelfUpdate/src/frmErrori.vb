''' <summary>
''' Error dialog that offers to retry the update later or to ignore it for good. It reports the
''' user's choice to the caller through Valida.
''' </summary>
Public Class frmErrori

#Region "Dichiarazioni"

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by the caller before showing the form; the number appears in the label and in the
    ''' confirmation prompt.
    ''' </summary>
    Public Versione As Long
    ''' <summary>
    ''' Stays False unless Ignora is confirmed, so closing the window any other way counts as a
    ''' retry.
    ''' </summary>
    Public Valida As Boolean

#End Region

    Private Sub frmErrori_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Lbl.Text = "Si consiglia di ripetere l'aggiornamento in un secondo momento cliccando sul pulsante ""Esegui aggiornamento al successivo riavvio"". Cliccando su ""Ignora"" non verrà piu' riproposto di eseguire l'installazione dell'aggiornamento n°" & Versione & " e quindi il sistema non verrà aggiornato."
        Txt.Text = "Errore durante l'aggiornamento di EvviVel.exe."

    End Sub

    Private Sub BtnRipeti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRipeti.Click

        Valida = False
        Me.Close()

    End Sub

    Private Sub BtnIgnora_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnIgnora.Click

        ' Only a Yes answer sets Valida and closes the form; No leaves the dialog open.
        If MsgBox("Attezione: non verrà piu' riproposto di eseguire l'aggiornamento n°" & Versione & ". Si desidera proseguire?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "ValvoLin Update") = MsgBoxResult.Yes Then
            Valida = True
            Me.Close()
        End If

    End Sub

    Private Sub frmErrori_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        ' Giving BtnRipeti focus on activation makes retry the keyboard default.
        BtnRipeti.Focus()

    End Sub

End Class
