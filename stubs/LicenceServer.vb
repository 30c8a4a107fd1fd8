' Stand-in for the product's licence server, which cannot be had here: it refuses every activation key.
Public Class LicenceServer

    Public Function Activate(ByVal key As String) As Boolean
        Return False
    End Function

End Class
