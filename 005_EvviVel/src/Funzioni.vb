Public Class Funzioni

    ''' <summary>
    ''' Appends "\" unless present: "C:\Dati" gives "C:\Dati\". An empty path stays empty.
    ''' </summary>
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
        Dim str As String

        ' Doubles single quotes for a SQL literal: O'Neil gives 'O''Neil'.
        str = "'" & Replace(x, "'", "''") & "'"

        Return str
    End Function

    Public Shared Function Fd(ByVal x As Date) As String
        Dim str As String

        ' Month first, unpadded: the 5th of March gives #3-5-yyyy#.
        str = "#" & x.Month & "-" & x.Day & "-" & x.Year & "#"

        Return str
    End Function

    Public Shared Function Nn(ByVal x As Object) As String
        Dim str As String

        str = ""
        ' Nothing becomes an empty string.
        If Not x Is Nothing Then
            str = x.ToString
        End If

        Return str
    End Function

End Class
