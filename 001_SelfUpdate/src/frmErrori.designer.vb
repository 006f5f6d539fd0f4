<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmErrori
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmErrori))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt = New System.Windows.Forms.TextBox()
        Me.BtnIgnora = New System.Windows.Forms.Button()
        Me.BtnRipeti = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Lbl = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(56, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(472, 46)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Si sono riscontrati alcuni problemi durante l'installazione dei seguenti file:"
        '
        'Txt
        '
        Me.Txt.Location = New System.Drawing.Point(16, 78)
        Me.Txt.Multiline = True
        Me.Txt.Name = "Txt"
        Me.Txt.Size = New System.Drawing.Size(620, 189)
        Me.Txt.TabIndex = 1
        Me.Txt.Text = ""
        '
        'BtnIgnora
        '
        Me.BtnIgnora.Image = CType(resources.GetObject("BtnIgnora.Image"), System.Drawing.Image)
        Me.BtnIgnora.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnIgnora.Location = New System.Drawing.Point(244, 344)
        Me.BtnIgnora.Name = "BtnIgnora"
        Me.BtnIgnora.Size = New System.Drawing.Size(117, 23)
        Me.BtnIgnora.TabIndex = 2
        Me.BtnIgnora.Text = "Ignora errori"
        '
        'BtnRipeti
        '
        Me.BtnRipeti.Image = CType(resources.GetObject("BtnRipeti.Image"), System.Drawing.Image)
        Me.BtnRipeti.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRipeti.Location = New System.Drawing.Point(371, 344)
        Me.BtnRipeti.Name = "BtnRipeti"
        Me.BtnRipeti.Size = New System.Drawing.Size(264, 23)
        Me.BtnRipeti.TabIndex = 3
        Me.BtnRipeti.Text = "Esegui aggiornamento al successivo riavvio"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(16, 28)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(53, 42)
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'Lbl
        '
        Me.Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Lbl.Location = New System.Drawing.Point(20, 282)
        Me.Lbl.Name = "Lbl"
        Me.Lbl.Size = New System.Drawing.Size(612, 46)
        Me.Lbl.TabIndex = 5
        Me.Lbl.Text = "Si sono riscontrati alcuni problemi durante l'installazione dei seguenti file:"
        '
        'frmErrori
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(653, 381)
        Me.ControlBox = False
        Me.Controls.Add(Me.Lbl)
        Me.Controls.Add(Me.BtnRipeti)
        Me.Controls.Add(Me.BtnIgnora)
        Me.Controls.Add(Me.Txt)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmErrori"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ValvoLin Update - Errori"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Txt As System.Windows.Forms.TextBox
    Friend WithEvents BtnIgnora As System.Windows.Forms.Button
    Friend WithEvents BtnRipeti As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Lbl As System.Windows.Forms.Label

End Class
