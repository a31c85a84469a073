Imports System.Windows, System.Windows.Controls

''' <summary>
''' An empty class with no members of its own.
''' </summary>
Public Class SplashKill
End Class
