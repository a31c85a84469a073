''' <summary>
''' On load, DeText shows "Test" plus a random number from 20 to 23234233.
''' </summary>
Public Class Reply
    Private Sub Reply_Loaded(sender As Object, e As System.EventArgs) Handles Me.Loaded
        Dim rng As New Random
        DeText.Text = "Test" & rng.Next(20, 23234234)

    End Sub
End Class
