''' <summary>
''' Declares an empty server class and an enum of three server roles.
''' </summary>
Class ServerInfo
End Class

Enum ServerType
    Headers
    Download
    Upload
End Enum
