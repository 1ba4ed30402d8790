Namespace Global.Logging
    Public Class Logging
        ' One debug line for the calling program's trace listeners.
        Public Shared Sub Debug(ByVal message As String, ByVal modul As String, ByVal Dokumentid As Integer)
            System.Diagnostics.Trace.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & modul & " " & Dokumentid & ": " & message, "Debug")
        End Sub
    End Class
End Namespace
