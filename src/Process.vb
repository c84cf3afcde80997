Public Class Process

    ''' <summary>
    ''' Returns how many processes with the given name are running.
    ''' </summary>
    Public Shared Function ProcessCount(ByVal name As String) As Integer
        Return System.Diagnostics.Process.GetProcessesByName(name).Length
    End Function

End Class
