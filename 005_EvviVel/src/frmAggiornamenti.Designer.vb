Partial Class frmAggiornamenti
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Txt As System.Windows.Forms.TextBox
    Friend WithEvents BtnNext As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LaVer As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Txt = New System.Windows.Forms.TextBox
        Me.BtnNext = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.LaVer = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Txt
        '
        Me.Txt.Location = New System.Drawing.Point(8, 80)
        Me.Txt.Multiline = True
        Me.Txt.Name = "Txt"
        Me.Txt.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Txt.Size = New System.Drawing.Size(712, 184)
        Me.Txt.TabIndex = 0
        '
        'BtnNext
        '
        Me.BtnNext.Image = Global.EvviVel.My.Resources.Resources.Ok
        Me.BtnNext.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnNext.Location = New System.Drawing.Point(600, 272)
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.Size = New System.Drawing.Size(120, 24)
        Me.BtnNext.TabIndex = 1
        Me.BtnNext.Text = "Installa"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Location = New System.Drawing.Point(64, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(656, 40)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Sono stati rilevati dei nuovi aggiornamenti per ValvoLin. Per poter utilizzare il " & _
            "programma è necessario installarli. Fare click su ""Installa"" per procedere con l'aggior" & _
            "namento."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.EvviVel.My.Resources.Resources.AggiornamentiPng
        Me.PictureBox1.Location = New System.Drawing.Point(14, 16)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'LaVer
        '
        Me.LaVer.Location = New System.Drawing.Point(11, 286)
        Me.LaVer.Name = "LaVer"
        Me.LaVer.Size = New System.Drawing.Size(136, 16)
        Me.LaVer.TabIndex = 4
        Me.LaVer.Text = "Versione 1.0.0.0"
        '
        'frmAggiornamenti
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(728, 311)
        Me.ControlBox = False
        Me.Controls.Add(Me.LaVer)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtnNext)
        Me.Controls.Add(Me.Txt)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmAggiornamenti"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Nuovi aggiornamenti pronti per l'installazione..."
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
