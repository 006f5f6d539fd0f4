<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigurazione
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Dlg As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
    Friend WithEvents TxtUrlDownload As System.Windows.Forms.TextBox
    Friend WithEvents TxtUrlServer As System.Windows.Forms.TextBox
    Friend WithEvents TxtInterval As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtPathDownload As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtPWDSA As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtAppPath As System.Windows.Forms.TextBox
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'La procedura può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Dlg = New System.Windows.Forms.FolderBrowserDialog
        Me.TxtUrlDownload = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TxtUrlServer = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TxtInterval = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.BtnOk = New System.Windows.Forms.Button
        Me.BtnAnnulla = New System.Windows.Forms.Button
        Me.TxtPathDownload = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TxtPWDSA = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TxtAppPath = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'TxtUrlDownload
        '
        Me.TxtUrlDownload.Location = New System.Drawing.Point(198, 26)
        Me.TxtUrlDownload.Name = "TxtUrlDownload"
        Me.TxtUrlDownload.Size = New System.Drawing.Size(431, 20)
        Me.TxtUrlDownload.TabIndex = 4
        Me.TxtUrlDownload.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(-8, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(197, 23)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Url download aggiornamenti"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtUrlServer
        '
        Me.TxtUrlServer.Location = New System.Drawing.Point(198, 54)
        Me.TxtUrlServer.Name = "TxtUrlServer"
        Me.TxtUrlServer.Size = New System.Drawing.Size(431, 20)
        Me.TxtUrlServer.TabIndex = 7
        Me.TxtUrlServer.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(-8, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(197, 23)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Url Server"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtInterval
        '
        Me.TxtInterval.Location = New System.Drawing.Point(198, 106)
        Me.TxtInterval.Name = "TxtInterval"
        Me.TxtInterval.Size = New System.Drawing.Size(56, 20)
        Me.TxtInterval.TabIndex = 10
        Me.TxtInterval.Text = ""
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(-8, 106)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(197, 23)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Intervallo download (minuti)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BtnOk
        '
        Me.BtnOk.Location = New System.Drawing.Point(552, 192)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.TabIndex = 13
        Me.BtnOk.Text = "Ok"
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Location = New System.Drawing.Point(467, 192)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.TabIndex = 14
        Me.BtnAnnulla.Text = "Annulla"
        '
        'TxtPathDownload
        '
        Me.TxtPathDownload.Location = New System.Drawing.Point(198, 80)
        Me.TxtPathDownload.Name = "TxtPathDownload"
        Me.TxtPathDownload.Size = New System.Drawing.Size(431, 20)
        Me.TxtPathDownload.TabIndex = 15
        Me.TxtPathDownload.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(-8, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(197, 23)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Path download aggiornamenti"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtPWDSA
        '
        Me.TxtPWDSA.Location = New System.Drawing.Point(198, 131)
        Me.TxtPWDSA.Name = "TxtPWDSA"
        Me.TxtPWDSA.Size = New System.Drawing.Size(146, 20)
        Me.TxtPWDSA.TabIndex = 17
        Me.TxtPWDSA.Text = ""
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(-8, 131)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(197, 23)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "Password utente 'sa'"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtAppPath
        '
        Me.TxtAppPath.Location = New System.Drawing.Point(198, 158)
        Me.TxtAppPath.Name = "TxtAppPath"
        Me.TxtAppPath.Size = New System.Drawing.Size(431, 20)
        Me.TxtAppPath.TabIndex = 19
        Me.TxtAppPath.Text = ""
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(-8, 158)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(197, 23)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "Cartella di installazione programma"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmConfigurazione
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(640, 229)
        Me.ControlBox = False
        Me.Controls.Add(Me.TxtAppPath)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxtPWDSA)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtPathDownload)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.TxtInterval)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtUrlServer)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtUrlDownload)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigurazione"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configurazione"
        Me.ResumeLayout(False)

    End Sub

End Class
