''' <summary>
''' Shared string helpers that normalise folder paths, wrap text and dates in delimited literals,
''' and turn possibly null values into strings.
''' </summary>
Public Class Funzioni

#Region "Funzioni Standard"

    Public Shared Function Mb(ByVal path As String) As String
        If path = "" Then
            Return ""
        Else
            ' Adds a backslash only when it is missing, so "C:\App" becomes "C:\App\"; an empty
            ' path stays empty.
            If path.Substring(path.Length - 1, 1) = "\" Then
                Return path
            Else
                Return path & "\"
            End If
        End If

    End Function

    Public Shared Function Fc(ByVal x As String) As String

        ' Each single quote is doubled, so O'Neil becomes 'O''Neil'.
        Return "'" & Replace(x, "'", "''") & "'"

    End Function

    Public Shared Function Fd(ByVal x As DateTime) As String

        ' Month comes first, so 5 March 2024 gives #3-5-2024#.
        Return "#" & x.Month & "-" & x.Day & "-" & x.Year & "#"

    End Function

    Public Shared Function Nn(ByVal x As Object) As String

        Dim S As String = ""
        If Not x Is Nothing Then
            S = x.ToString
        End If
        Return S

    End Function

#End Region

End Class
