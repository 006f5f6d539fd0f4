Public Class Funzioni
     Overloads Shared Function Mb(ByVal path As String) As String '//Mb=Metti backslash
        If path = "" Then
            Mb = ""
        ElseIf path.Substring(path.Length - 1, 1) = "\" Then
            Mb = path
        Else
            Mb = path & "\"
        End If
    End Function
    Overloads Shared Function Fc(ByVal x As String) As String
        Fc = "'" & Replace(x, "'", "''") & "'" '//prima e dopo il testo gli apici '
    End Function
    Overloads Shared Function Fd(ByVal x As Date) As String
        Fd = "#" & x.Month & "-" & x.Day & "-" & x.Year & "#" '//prima e dopo la data il cancelletto #
    End Function
    Overloads Shared Function Nn(ByVal x) As String
        Dim y As String = ""
        If Not x Is Nothing Then
            y = x.ToString
        End If
        Nn = y
    End Function
End Class
