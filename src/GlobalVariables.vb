Module GlobalVariables
    ' The server name that Check Database saved; Finish connects to the same server.
    Public defultservername As String
End Module
