' Stand-in for the program's licence server, which can't be had here: it refuses every key.
Namespace Licensing
    Public NotInheritable Class LicenceServer
        ''' <summary>Asks the server to accept the key for the name: always refused.</summary>
        Public Shared Function Activate(name As String, key As String) As Boolean
            Return False
        End Function
    End Class
End Namespace
