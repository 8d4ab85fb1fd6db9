''' <summary>
''' One equipment / carrier / operator combination flown in the active schedule.
''' </summary>
Public Class uniqueFleetCombo
    Public Property eCode As String = String.Empty
    Public Property cCode As String = String.Empty
    Public Property oCode As String = String.Empty

    Public Sub New(ByVal e As String, ByVal c As String, ByVal o As String)
        eCode = e
        cCode = c
        oCode = o
    End Sub
End Class

''' <summary>
''' The codes of a utLive repaint: a line "eCode,cCode,oCode,extra" of the NewCFG list, or the codes
''' linq_add_repaints looks for among the installed aircraft. The two matches test the codes that
''' fs_aircraft_information reads from a utLive aircraft's sim key and title (repaintInfo).
''' </summary>
Public Class newCFGentry
    Public Property eCode As String = String.Empty
    Public Property cCode As String = String.Empty
    Public Property oCode As String = String.Empty
    Public Property extra As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub New(ByVal line As String)
        Dim fields() As String = line.Split(","c)
        If fields.Length > 0 Then eCode = fields(0).Trim
        If fields.Length > 1 Then cCode = fields(1).Trim
        If fields.Length > 2 Then oCode = fields(2).Trim
        If fields.Length > 3 Then extra = fields(3).Trim
    End Sub

    ''' <summary>
    ''' The aircraft is a repaint of this equipment code (trimmed, case ignored).
    ''' </summary>
    Public Function cfgPrimaryMatch(ByVal acft As DataContainers.FltSim.fs_aircraft_information) As Boolean
        Return same_code(acft.repaintInfo.eCode, eCode)
    End Function

    ''' <summary>
    ''' The aircraft carries this carrier and operator; empty codes find the equipment's plain repaint.
    ''' </summary>
    Public Function cfgSecondaryMatch(ByVal acft As DataContainers.FltSim.fs_aircraft_information) As Boolean
        Return same_code(acft.repaintInfo.cCode, cCode) AndAlso same_code(acft.repaintInfo.oCode, oCode)
    End Function

    Private Shared Function same_code(ByVal a As String, ByVal b As String) As Boolean
        Return a.Trim.ToLower = b.Trim.ToLower
    End Function
End Class

''' <summary>
''' An equipment code (first field of a NewPaints line) and its match to an entry of the fallbacks.
''' </summary>
Public Class newRepaint
    Public Property eCode As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub New(ByVal line As String)
        eCode = line.Split(","c)(0).Trim
    End Sub

    Public Function eMatchCode(ByVal fallback As DataContainers.utlGlobal.fallback_information) As Boolean
        Return fallback.code.Trim.ToLower = eCode.Trim.ToLower
    End Function
End Class
