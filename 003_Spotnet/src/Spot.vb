''' <summary>
''' Holds one spot's title, starting as an empty string, not Nothing.
''' </summary>
Public Class Spot
    Public Title As String = ""
End Class
