''' <summary>
''' The event data handed to a CommentNewCommentEventHandler when a new comment is received
''' </summary>
Public Class SpotnetNewCommentEventArgs
    Inherits EventArgs
End Class
