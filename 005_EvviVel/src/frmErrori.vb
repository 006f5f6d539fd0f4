' Dialog shown after a failed update. It lists the messages gathered in Errori and lets the user
' choose between retrying later and ignoring. The caller sets Versione before ShowDialog and reads
' Valida afterwards. Retry sets Valida to false and ChiudiTutto to true, which ends the update
' loop. Ignore, after a Yes confirmation, sets Valida to true.
Imports System.Data.OleDb
Imports Microsoft.Win32

Public Class frmErrori
    Inherits System.Windows.Forms.Form

    Public Versione As Long
    Public Valida As Boolean

    Private Sub frmErrori_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim I As Long
        Dim Str As String

        For I = 0 To Errori.Count - 1
            ' Builds a numbered list with a blank line between entries, for example "1) msg" and
            ' then "2) msg". Str starts as Nothing, which concatenation treats as empty.
            Str = Str & CStr(I + 1) & ") " & Errori(I) & vbCrLf & vbCrLf
        Next

        Lbl.Text = "Si consiglia di ripetere l'aggiornamento in un secondo momento cliccando sul pulsante ""Esegui aggiornamento al successivo riavvio"". Cliccando su ""Ignora"" non verrà piu' riproposto di eseguire l'installazione dell'aggiornamento n°" & Versione & " e quindi il sistema non verrà aggiornato."

        Txt.Text = Str

    End Sub

    Private Sub BtnRipeti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRipeti.Click
        Valida = False
        ChiudiTutto = True
        Me.Close()
    End Sub

    Private Sub BtnIgnora_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnIgnora.Click
        If MsgBox("Attezione: non verrà piu' riproposto di eseguire l'aggiornamento n°" & Versione & ". Si desidera proseguire?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "ValvoLin Update") = vbYes Then
            Valida = True
            Me.Close()
        End If
    End Sub

    Private Sub frmErrori_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Focus returns to retry on every activation, so pressing Enter picks the choice that
        ' keeps the update pending.
        BtnRipeti.Focus()
    End Sub
End Class
