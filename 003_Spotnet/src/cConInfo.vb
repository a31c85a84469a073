''' <summary>
''' Holds a server, its type, trusted keys and a signature-checking switch.
''' </summary>
Class cConInfo
    Public SVR As ServerInfo
    Public SVRType As ServerType
    Public TrustedKeys() As String
    Public CheckSignatures As Boolean
End Class
