''' <summary>
''' none is last, so an unset animateType of 0 means airline, not none.
''' </summary>
Public Enum animateType
    airline
    airport
    none
    NA = none
    airlineAnimation = airline
    airportAnimation = airport
End Enum

Public Enum simLimitType
    by_only
    by_not
    utLive_no_limit = by_only
    ' utlSimulator's names: INCLUDE, domestic and MakingSimHarder apply the only-lists, EXCLUDE,
    ' tracking and MakingSimEasier the not-lists.
    INCLUDE = by_only
    EXCLUDE = by_not
    domestic = by_only
    tracking = by_not
    MakingSimHarder = by_only
    MakingSimEasier = by_not
    ' utlActiveSimulator's names: All and inclusive apply the only-lists, Except and exclusive the
    ' not-lists.
    All = by_only
    inclusive = by_only
    Except = by_not
    exclusive = by_not
End Enum
''' <summary> Enumerated values to specify the type of flight information to pull from the database
''' (Upcoming or Existing flights) </summary>
Public Enum flight_category
    ''' <summary>
    ''' existing is 0, so an unset value means existing flights.
    ''' </summary>
    existing
    upcoming
    ''' <summary>
    ''' The simulation engine's loads: All and SCHEDULED load every leg near the clock's time
    ''' afresh, active adds the legs that came near it since.
    ''' </summary>
    All
    active
    SCHEDULED
End Enum

''' <summary> 
''' Data type enumerated values to specify the type of location to show info for. These types are:
''' country, airline, or airport
''' </summary>
Public Enum DataType
    country  'ISO data
    airline  'airline for an airline in the airline list
    airport  'airport in an airline
    Countries = country
    Airlines = airline
    Airports = airport
    Domestic = country 'the statistics panel's country view
    airport_route = airport 'the map's airport view: routes to the selected airport's destinations
    airline_route = airline 'the map's airline view: the selected airline's routes
End Enum
''' <summary> 
''' The various MapTypes that are currently configured  in this application.
''' </summary>
Public Enum MapType
    world 'when showing the entire world connected to our range [-180 to +180]
    country 'country mapping of SUB shapes to be shown
    interior 'to display the interior landscape
    item 'interior items: airplanes, beacons, etc. [GROUP OFF...]
    stats
    FourSectors
    Country_Region_State = interior
    Airport = item
End Enum
''' <summary>
''' When redrawing the scale
''' </summary>
Public Enum redrawType
    ''' <summary>
    ''' scale is 0 and is the value of an unset redrawType.
    ''' </summary>
    scale
    translation
    fullDraw
    recalculation = scale
    update = translation
End Enum
''' <summary>
''' COUNT TYPE
''' </summary>
Public Enum CountType
    Airframe
    Airlines
    Airports
    Domestic
    International
    Total
    CollectionDomestic
    CollectionInternational
    Airframes = Airframe
    Daily_Domestic = CollectionDomestic
    Daily_Interntl = CollectionInternational
End Enum
''' <summary>
''' GRAPH TYPE
''' </summary>
Public Enum GraphType
    hourly
    daily
    weekly
    Current = weekly 'the totals ring; no hourly or daily lists
    HourlyFlights = hourly
End Enum
