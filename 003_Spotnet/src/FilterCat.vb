''' <summary>
''' Holds a filter category's name, image, query text and margin in public fields, exposing them
''' through read-only properties, plus a fixed font size and a margin string built from the number.
''' </summary>
Class FilterCat
#Region "Fields (4)"

    Public sName As String = ""
    Public sImage As String = ""
    Public sQuery As String = ""
    Public lMargin As Integer = 0

#End Region

    Public ReadOnly Property Name() As String
        Get
            Return sName
        End Get
    End Property

    Public ReadOnly Property Image() As String
        Get
            Return sImage
        End Get
    End Property

    Public ReadOnly Property Query() As String
        Get
            Return sQuery
        End Get
    End Property

    Public ReadOnly Property Fontsize() As Integer
        Get
            Return 15
        End Get
    End Property

    Public ReadOnly Property Margin() As String
        Get
            ' Only the first of the four comma-separated values varies: lMargin 20 gives
            ' "20,0,0,0".
            Return lMargin & ",0,0,0"
        End Get
    End Property

End Class
