''' <summary>
''' Helpers for building paths and query text: one adds a trailing backslash to a non-empty path,
''' one wraps text in single quotes with embedded quotes doubled, one writes a date as
''' #month-day-year#, and one turns Nothing into an empty string.
''' </summary>
Public Class Funzioni

    Public Shared Function Mb(ByVal path As String) As String

        If path = "" Then
            Return ""
        End If

        If path.Substring(path.Length - 1, 1) = "\" Then
            Return path
        Else
            Return path & "\"
        End If

    End Function

    Public Shared Function Fc(ByVal x As String) As String
        Return "'" & Replace(x, "'", "''") & "'"
    End Function

    Public Shared Function Fd(ByVal x As Date) As String
        Return "#" & x.Month & "-" & x.Day & "-" & x.Year & "#"
    End Function

    Public Shared Function Nn(ByVal x As Object) As String
        Dim str As String

        str = ""
        If Not x Is Nothing Then
            str = x.ToString
        End If

        Return str
    End Function

End Class
