' Plain data holder with two public string fields, both starting empty.
Option Explicit On

Public Class SpotExOld
    Public Groups As String = ""
    Public FileName As String = ""
End Class
