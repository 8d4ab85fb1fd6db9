''' <summary>
''' Declares sb_Counts with no members of its own in this block.
''' </summary>
Public Class sb_Counts

End Class
