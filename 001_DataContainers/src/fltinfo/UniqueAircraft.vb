' Defines a tail rule set that copies a list of rule strings into its own list, and an aircraft
' record whose Clone builds a new flight list from each schedule's own Clone.
Namespace fltinfo
Public Class tail_rule_set
    Public Property rule_key As String = String.Empty
    Public Property needed_count As Integer = 0
    Public Property rules As New List(Of String)
    Public Property randomTailNumbers As New List(Of String)

    Public Sub New()

    End Sub

    Public Sub New(ByVal newKey As String, ByVal inRules As List(Of String), ByVal theCount As Integer)
        rule_key = CStr(newKey)
        needed_count = theCount
        ' AddRange copies the items into this instance's own list, so later changes to inRules do
        ' not reach it; a Nothing list throws.
        rules.AddRange(inRules)
    End Sub

End Class
Public Class unique_aircraft
    Implements System.ICloneable

    Public Property acftID As Integer
    Public Property flights As New List(Of flight_schedule)

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim new_unique As New unique_aircraft
        new_unique.acftID = acftID
        Dim new_sked As flight_schedule

        For Each sked In flights
            new_sked = sked.Clone
            new_unique.flights.Add(new_sked)
        Next

        Return new_unique
    End Function

End Class
End Namespace
