' Stand-in for the outside Licensor library (the licence check the DalsaRel service runs in OnStart).
' The real library is not in this project and no registry serves it. This stand-in holds only the
' members Service1 calls and always refuses: ValidateKey returns -1 for every product, so the
' service logs the refusal, sets ExitCode and stops without starting the dispatcher.
Namespace Global.Licensor
    Public Class Licensor
        Public ServiceMode As Boolean
        Public ErrorMsg As String = ""
        Public licensepath As String = ""

        Public Function ValidateKey(ByVal product As String) As Integer
            licensepath = AppDomain.CurrentDomain.BaseDirectory
            ErrorMsg = "No licence for " & product & ": the licence library is not available (stand-in)"
            Return -1
        End Function
    End Class
End Namespace
