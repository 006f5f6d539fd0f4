' Edits three directory paths: the install folder, the update folder on the server and the report
' folder. Each is stored under the current user's registry. Load fills the fields from
' PathValvoLin, PathReport and PathDownload, and the folder buttons write the chosen paths into
' the text boxes. Save checks the paths and writes them. Exit writes a status value and ends the
' application.
Imports Microsoft.Win32
Public Class frmConfigurazione

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub BtnEsci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEsci.Click
        ' Writes Stato = "1" under the AutoUpdate key, then End stops the whole process at once
        ' without raising the form's closing events.
        Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ValvoLin\AutoUpdate").SetValue("Stato", "1")
        End
    End Sub

    Private Sub BtnSalva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSalva.Click
        ' Only the install and server fields are checked. The report path is saved as typed.
        If TxtServer.Text <> "" And TxtValvoLin.Text <> "" Then
            If System.IO.Directory.Exists(TxtServer.Text) And System.IO.Directory.Exists(TxtValvoLin.Text) Then
                ' A server folder that contains a "NonUsare" subfolder is rejected, and the form
                ' stays open.
                If System.IO.Directory.Exists(Mb(TxtServer.Text) & "NonUsare") Then
                    MsgBox("E' stata specificata una directory non valida come 'Directory sul server per gli aggiornamenti'. Modificarla", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
                ' CreateSubKey opens the key or creates it, and Using closes it after the three
                ' writes.
                Using Percorsi As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ValvoLin\Percorsi")
                    Percorsi.SetValue("TargetDir", Mb(TxtValvoLin.Text))
                    Percorsi.SetValue("CartellaAggiornamenti", Mb(TxtServer.Text))
                    Percorsi.SetValue("PathRPT", Mb(TxtReport.Text))
                End Using
                Me.Close()
                Exit Sub
            End If
        End If
        ' Reached when a required field is empty or one of the two folders does not exist.
        MsgBox("Tutti i campi devono contenere dei nomi di directory validi!", MsgBoxStyle.Information, "ValvoLin Update")
    End Sub

    Private Sub BtnDirValvoLin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDirValvoLin.Click
        Folder.Description = "Selezionare la cartella in cui è stato installato ValvoLin"
        Folder.ShowNewFolderButton = False
        Folder.RootFolder = Environment.SpecialFolder.Desktop
        ' Dir returns a non-empty name only when the folder exists, so the default install path is
        ' preselected only then.
        If Dir("C:\Programmi\ValvoLin", FileAttribute.Directory) <> "" Then Folder.SelectedPath = "C:\Programmi\ValvoLin"
        If Folder.ShowDialog = Windows.Forms.DialogResult.OK Then
            TxtValvoLin.Text = Folder.SelectedPath
        End If
    End Sub

    Private Sub frmConfigurazione_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TxtValvoLin.Text = PathValvoLin
        TxtReport.Text = PathReport
        TxtServer.Text = PathDownload
    End Sub

    Private Sub BtnDirAgg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDirAgg.Click
        Folder.Description = "Selezionare la cartella per gli aggiornamenti automatici"
        Folder.ShowNewFolderButton = False
        Folder.RootFolder = Environment.SpecialFolder.Desktop
        If Folder.ShowDialog = Windows.Forms.DialogResult.OK Then
            TxtServer.Text = Folder.SelectedPath
        End If
    End Sub
End Class
