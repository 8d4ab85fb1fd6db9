' Holds one aircraft's ID, callsign, equipment size and name, plan text and position; strings
' start empty and equip starts at -1.
Namespace fltinfo
Public Class aircraft_drawing_information
    Public Property acID As String = String.Empty
    Public Property callsign As String = String.Empty
    Public Property equip As Integer = -1
    Public Property curPosInfo As New position

    Public Property plan As String = String.Empty
    Public Property equipName As String = String.Empty

    Public Sub New()

    End Sub

    ''' <summary>
    ''' eName sets equipName and pInfo sets plan, unlike the property order; curPosInfo gets
    ''' cpi.Clone rather than cpi itself.
    ''' </summary>
    Public Sub New(ByVal id As String, ByVal cs As String, ByVal eSize As Integer, ByRef cpi As position, ByVal eName As String, ByVal pInfo As String)
        acID = id
        callsign = cs
        equip = eSize
        curPosInfo = cpi.Clone
        plan = pInfo
        equipName = eName
    End Sub
End Class
End Namespace
