''' <summary>
''' Load stores the spots; Load2 later adds one TextBlock per title to SP.
''' </summary>
Public Class Popular
    Dim zSpots As List(Of Spot)
    Public Sub Load(xSpots As List(Of Spot))
        zSpots = xSpots
        ' Runs Load2 later, at background priority.
        Me.Dispatcher.BeginInvoke(New Action(AddressOf Load2), Windows.Threading.DispatcherPriority.Background)
    End Sub

    Private Sub Load2()
        For Each xSpot As Spot In zSpots
            SP.Children.Add(New TextBlock With {.Text = xSpot.Title})
        Next
    End Sub
End Class
