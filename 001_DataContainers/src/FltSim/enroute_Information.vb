' Holds a flat record of codes, identifiers, names and numeric values as settable properties.
Namespace FltSim
Public Class enroute_Information
    Public Property cCode As String = String.Empty
    Public Property oCode As String = String.Empty
    Public Property eCode As String = String.Empty
    Public Property icao As String = String.Empty
    Public Property arr As String = String.Empty
    Public Property tailNumber As String = String.Empty
    Public Property callsign As String = String.Empty
    ''' <summary>
    ''' Integer ids and the two time fields start at -1, and density, pct and dist start at 0; the
    ''' parameterless constructor leaves these defaults in place.
    ''' </summary>
    Public Property fltnum As Integer = -1
    Public Property acftID As Integer = -1
    Public Property simID As String = String.Empty
    Public Property title As String = String.Empty
    Public Property fsID As Integer = -1
    Public Property planName As String = String.Empty
    Public Property pct As Double = 0
    Public Property dist As Double = 0
    Public Property density As Integer = 0
    Public Property isGA As Boolean = False
    Public Property dTime As Integer = -1
    Public Property aTime As Integer = -1

    Public Sub New()
        'empty constructor for things not bothered by emptiness
    End Sub

End Class
End Namespace
