''' <summary>
''' Shows Messaggio, set by the caller before ShowDialog, in a text box with nothing selected; key
''' presses are swallowed so the text can't be edited, and the next button closes the form.
''' </summary>
Public Class frmMessaggi
    Inherits System.Windows.Forms.Form

    Public Messaggio As String

    Private Sub frmMessaggi_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Txt.Text = Messaggio
        Txt.SelectionStart = 0
        Txt.SelectionLength = 0
    End Sub

    Private Sub Txt_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Txt.KeyDown
        e.Handled = True
        ' No typed character reaches the text either.
        e.SuppressKeyPress = True
    End Sub

    Private Sub BtnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNext.Click
        Me.Close()
    End Sub
End Class
