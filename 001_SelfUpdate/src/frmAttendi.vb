''' <summary>
''' Wait window that main shows during the file swap and closes before reporting the result.
''' </summary>
Public Class frmAttendi

End Class
