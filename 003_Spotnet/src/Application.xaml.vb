Class Application
    ''' <summary>
    ''' Loads the database named by the first argument and shows its spots in Popular.
    ''' </summary>
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Dim sFile As String = If(e.Args.Length > 0, e.Args(0), "")
        Dim db As DataTable = New cDatabase().LoadDatabase(sFile, New Status, New cLoadInfo, Nothing)
        Dim xSpots As New List(Of Spot)
        If db IsNot Nothing Then
            For Each row As DataRow In db.Rows
                xSpots.Add(New Spot With {.Title = row("Title")})
            Next
        End If
        Dim xPopular As New Popular
        Dim xWindow As New Window With {.Content = xPopular}
        xWindow.Show()
        xPopular.Load(xSpots)
    End Sub
End Class
