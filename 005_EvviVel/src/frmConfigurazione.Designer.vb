Partial Class frmConfigurazione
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
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnDirValvoLin As System.Windows.Forms.Button
    Friend WithEvents BtnEsci As System.Windows.Forms.Button
    Friend WithEvents BtnSalva As System.Windows.Forms.Button
    Friend WithEvents TxtValvoLin As System.Windows.Forms.TextBox
    Friend WithEvents TxtServer As System.Windows.Forms.TextBox
    Friend WithEvents Folder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BtnDirAgg As System.Windows.Forms.Button
    Friend WithEvents TxtReport As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TxtValvoLin = New System.Windows.Forms.TextBox
        Me.TxtServer = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.BtnDirValvoLin = New System.Windows.Forms.Button
        Me.BtnEsci = New System.Windows.Forms.Button
        Me.BtnSalva = New System.Windows.Forms.Button
        Me.Folder = New System.Windows.Forms.FolderBrowserDialog
        Me.Label3 = New System.Windows.Forms.Label
        Me.TxtReport = New System.Windows.Forms.TextBox
        Me.BtnDirAgg = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'TxtValvoLin
        '
        Me.TxtValvoLin.Location = New System.Drawing.Point(222, 25)
        Me.TxtValvoLin.Name = "TxtValvoLin"
        Me.TxtValvoLin.Size = New System.Drawing.Size(408, 20)
        Me.TxtValvoLin.TabIndex = 0
        '
        'TxtServer
        '
        Me.TxtServer.Location = New System.Drawing.Point(223, 57)
        Me.TxtServer.Name = "TxtServer"
        Me.TxtServer.Size = New System.Drawing.Size(408, 20)
        Me.TxtServer.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(37, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(171, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Directory di installazione ValvoLin"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(197, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Directory sul server per gli aggiornamenti"
        '
        'BtnDirValvoLin
        '
        Me.BtnDirValvoLin.Image = Global.EvviVel.My.Resources.Resources.folder
        Me.BtnDirValvoLin.Location = New System.Drawing.Point(640, 23)
        Me.BtnDirValvoLin.Name = "BtnDirValvoLin"
        Me.BtnDirValvoLin.Size = New System.Drawing.Size(32, 23)
        Me.BtnDirValvoLin.TabIndex = 4
        '
        'BtnEsci
        '
        Me.BtnEsci.Image = Global.EvviVel.My.Resources.Resources.ko
        Me.BtnEsci.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEsci.Location = New System.Drawing.Point(543, 122)
        Me.BtnEsci.Name = "BtnEsci"
        Me.BtnEsci.Size = New System.Drawing.Size(88, 23)
        Me.BtnEsci.TabIndex = 6
        Me.BtnEsci.Text = "Esci"
        '
        'BtnSalva
        '
        Me.BtnSalva.Image = Global.EvviVel.My.Resources.Resources.Ok
        Me.BtnSalva.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnSalva.Location = New System.Drawing.Point(447, 122)
        Me.BtnSalva.Name = "BtnSalva"
        Me.BtnSalva.Size = New System.Drawing.Size(88, 23)
        Me.BtnSalva.TabIndex = 7
        Me.BtnSalva.Text = "Salva"
        '
        'Folder
        '
        Me.Folder.RootFolder = System.Environment.SpecialFolder.MyComputer
        Me.Folder.ShowNewFolderButton = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(149, 87)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Path report"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtReport
        '
        Me.TxtReport.Location = New System.Drawing.Point(223, 87)
        Me.TxtReport.Name = "TxtReport"
        Me.TxtReport.Size = New System.Drawing.Size(408, 20)
        Me.TxtReport.TabIndex = 8
        '
        'BtnDirAgg
        '
        Me.BtnDirAgg.Image = Global.EvviVel.My.Resources.Resources.folder
        Me.BtnDirAgg.Location = New System.Drawing.Point(640, 54)
        Me.BtnDirAgg.Name = "BtnDirAgg"
        Me.BtnDirAgg.Size = New System.Drawing.Size(32, 23)
        Me.BtnDirAgg.TabIndex = 10
        '
        'frmConfigurazione
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(682, 166)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnDirAgg)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtReport)
        Me.Controls.Add(Me.BtnSalva)
        Me.Controls.Add(Me.BtnEsci)
        Me.Controls.Add(Me.BtnDirValvoLin)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtServer)
        Me.Controls.Add(Me.TxtValvoLin)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigurazione"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configurazione aggiornamenti automatici - client"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
