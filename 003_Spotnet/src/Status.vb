''' <summary>
''' Receives a loader's progress: keeps the last percentage and the last text that was not empty.
''' </summary>
Class Status
    Public Text As String = ""
    Public Progress As Integer

    Public Sub ProgressChanged(ByVal sText As String, ByVal lProgress As Integer)
        If Len(sText) > 0 Then Text = sText
        Progress = lProgress
    End Sub
End Class
