''' <summary>
''' Progress window with no control box, so whoever shows it must close it.
''' </summary>
Public Class frmBarraProg

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
