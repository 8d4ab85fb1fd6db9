' Pairs an airline's ICAO code with its IATA code, both empty by default.
Namespace fltinfo
Public Class airline_recode
    Public Property icao As String = String.Empty
    Public Property iata As String = String.Empty
End Class
End Namespace
