''' <summary>
''' Represents the method that will handle events raised when a new comment is received
''' </summary>
Public Delegate Sub CommentNewCommentEventHandler(ByVal e As SpotnetNewCommentEventArgs)
