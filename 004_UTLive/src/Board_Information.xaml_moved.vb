''' <summary>
''' Declares sb_Information with no members of its own in this block.
''' </summary>
Public Class sb_Information

End Class
