''' <summary>
''' Shows the text that the caller puts in the public Descrizione field, next to the application's
''' product version. Descrizione must be set before the form loads, because Load copies it into the
''' text box only once and puts the caret at the start with nothing selected. Key events on the text
''' box are marked handled, so typing does not edit the text. Each time the form is activated, focus
''' moves to the button that closes it.
''' </summary>
Public Class frmAggiornamenti

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Descrizione As String
    Private Sub BtnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNext.Click
        Me.Close()
    End Sub

    Private Sub frmAggiornamenti_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LaVer.Text = "Versione: " & Application.ProductVersion
        Txt.Text = Descrizione
        Txt.SelectionStart = 0
        Txt.SelectionLength = 0
    End Sub

    Private Sub Txt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Txt.KeyPress
        e.Handled = True
    End Sub

    Private Sub Txt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Txt.KeyDown
        e.Handled = True
    End Sub

    Private Sub frmAggiornamenti_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        BtnNext.Focus()
    End Sub
End Class
