''' <summary>
''' Groups a named, identified procedure of a given type with its ordered legs.
''' </summary>
Public Class FlightPlan_Procedure

    Public Property name As String = String.Empty
    Public Property ident As String = String.Empty
    Public Property pType As procedure_type
    Public Property legs As New List(Of FlightPlan_Leg)

End Class
