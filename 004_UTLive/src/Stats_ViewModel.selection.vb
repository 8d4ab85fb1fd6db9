Imports DataContainers
Imports DataContainers.fltinfo
Imports DataContainers.visualization.statistics

''' <summary>
''' The choices made on the statistics tab: a country or airport clicked on the map (through
''' utlive_ViewModel.SetSelectedCountry / SetSelectedAirport), an airline picked in the combo and the
''' Hourly / Daily / Weekly radios. Each sets the selection and modes, then rebuilds the figures
''' with TaskUpdateStatistics.
''' </summary>
Partial Public Class Stats_ViewModel

#Region "Selection"
    ''' <summary>
    ''' map and data are the map and data modes the map asks for (ZoomControl.SetViewMode).
    ''' An unknown code selects the World entry "XXX".
    ''' </summary>
    Public Sub SelectCountry(country As SelectedCountryData, map As MapType, data As DataType, ByRef info As default_information)
        selectedCountry = FindAndSetSelectedCountry(country.Code)
        mapMode = map
        dataMode = data
        TaskUpdateStatistics(info)
    End Sub

    ''' <summary>
    ''' The airport with its destinations (for the route map).
    ''' </summary>
    Public Sub SelectAirport(icao As String, map As MapType, data As DataType, ByRef info As default_information)
        selectedAirport = get_statisticsAirport(icao, True, info)
        mapMode = map
        dataMode = data
        TaskUpdateStatistics(info)
    End Sub

    ''' <summary>
    ''' An entry of the airline combo (carrier, operator or header line) selects the fleet entry
    ''' with the same carrier and operator codes. Nothing, or codes not in the fleet, change nothing.
    ''' </summary>
    Public Sub SelectAirline(item As stats_airline, ByRef info As default_information)
        If item Is Nothing Then Return
        Dim a As stats_airline = get_airline(item.cCode, item.oCode)
        If a Is Nothing Then Return

        selectedAirline = a
        dataMode = DataType.Airlines
        TaskUpdateStatistics(info)
    End Sub

    ''' <summary>
    ''' Hourly and Daily need the bucket lists that TaskUpdateStatistics builds for the mode.
    ''' </summary>
    Public Sub SelectGraphMode(mode As GraphType, ByRef info As default_information)
        If mode = graphMode Then Return
        graphMode = mode
        TaskUpdateStatistics(info)
    End Sub

    ''' <summary>
    ''' One entry per carrier and operator pair flown in the schedule, named from info.airlines
    ''' (the code stands in for a name the file lacks); iso and callsign are the operator's.
    ''' </summary>
    Private Function Create_Fleet(ByRef info As default_information) As List(Of stats_airline)
        Dim result As New List(Of stats_airline)
        Dim codePairs = (From fs In flights Select fs.cCode, fs.oCode).Distinct.ToList

        For Each p In codePairs
            Dim car As airline_information = info.airlines.FirstOrDefault(Function(al) al.code = p.cCode)
            Dim oper As airline_information = info.airlines.FirstOrDefault(Function(al) al.code = p.oCode)

            result.Add(New stats_airline With {
                .cCode = p.cCode,
                .oCode = p.oCode,
                .cName = If(car IsNot Nothing, car.name, p.cCode),
                .oName = If(oper IsNot Nothing, oper.name, p.oCode),
                .iso = If(oper IsNot Nothing, oper.country, String.Empty),
                .callsign = If(oper IsNot Nothing, oper.callsign, String.Empty)
            })
        Next

        Return result
    End Function
#End Region

End Class
