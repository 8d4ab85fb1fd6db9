''' <summary>
''' An aircraft ID with the operator code that supplies its tail number. Two pairs with the same
''' values are equal, so Distinct keeps one of them.
''' </summary>
Public Class sim_changedAircraftTupple(Of T1, T2)
    Public Property acftID As T1
    Public Property oCode As T2

    Public Sub New(a As T1, b As T2)
        acftID = a
        oCode = b
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim o = TryCast(obj, sim_changedAircraftTupple(Of T1, T2))
        Return o IsNot Nothing AndAlso Object.Equals(acftID, o.acftID) AndAlso Object.Equals(oCode, o.oCode)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Tuple.Create(acftID, oCode).GetHashCode
    End Function
End Class

''' <summary>
''' An aircraft ID with the ISO code of its departure country. Equal values make equal pairs.
''' </summary>
Public Class sim_repaintTupple(Of T1, T2)
    Public Property acftID As T1
    Public Property dep_iso As T2

    Public Sub New(a As T1, b As T2)
        acftID = a
        dep_iso = b
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim o = TryCast(obj, sim_repaintTupple(Of T1, T2))
        Return o IsNot Nothing AndAlso Object.Equals(acftID, o.acftID) AndAlso Object.Equals(dep_iso, o.dep_iso)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Tuple.Create(acftID, dep_iso).GetHashCode
    End Function
End Class

Partial Public Class utlSimulator
    ''' <summary>
    ''' The legs that belong to an aircraft (a negative acftID has none).
    ''' </summary>
    Private Function acftFilter(ByVal f As DataContainers.fltinfo.flight_schedule) As Boolean
        Return f.acftID >= 0
    End Function
End Class
