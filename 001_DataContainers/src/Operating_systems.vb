''' <summary>
''' The sort type enumerated values indicating in what order the flights will be displayed in the
''' status board
''' </summary>
Public Enum StatusBoardSortType
    ''' <summary>
    ''' set_headers treats none like airline when placing the sort arrow.
    ''' </summary>
    none
    airline
    city
    aircraft
    time
    fltnum
    ' The in-simulator board's departure and arrival columns (002 sb_base).
    dep
    arr
    ' The names UTLive's board uses for the same sorts (SB_ViewModel, and the column header click
    ' of tab_simulation_statusboard: columns flight, time, city, aircraft, flight number, status).
    direction_city = city
    air_no = fltnum
    flightID = airline
    departureTime = time
    destination = city
    altitude = aircraft
    speed = fltnum
    ' The status column takes no sort.
    enrouteTime = none
    ' The in-simulator board's time and flight columns (002 sb_base): scheduled departure on the
    ' departures list, scheduled arrival on the arrivals list, callsign (operator and flight number).
    etd = time
    eta = time
    cs = fltnum
End Enum
''' <summary> The sort direction enumerated values to define the direction the flights should
''' be sorted in </summary>
Public Enum StatusBoardSortDirection
    ascending
    descending
End Enum
''' <summary> 
''' The type of status board we are using
''' </summary>
Public Enum StatusBoardType
    departure
    arrival
    departures = departure
    arrivals = arrival
    DEPARTURE_BOARD = departure
    ARRIVAL_BOARD = arrival
    Departing = departure
    Arriving = arrival
    onDeparture = departure
    onArrival = arrival
End Enum
''' <summary> 
''' Determines the order that the gates will be assigned in by the AI
''' </summary>
Public Enum RepaintSortType
    equipment
    airline
    carrier = airline
End Enum

''' <summary>
''' This is a flag set: low Or high gives 3, which means both.
''' </summary>
<Flags()> Public Enum airway_type As Byte
    none = 0
    low = 1
    high = 2
End Enum

''' <summary>
''' The enumerated order of the runway group (SID's and STAR's)
''' </summary>
Public Enum procedure_type As Byte
    ''' <summary>
    ''' Values are fixed as Byte, so stored or cast values stay stable.
    ''' </summary>
    sid = 0
    star = 1
End Enum
''' <summary>
''' For waypoint transitions
''' </summary>
Public Enum transition_type As Byte
    runway = 0
    departure = 1
    arrival = 2
    common = 3
End Enum

''' <summary>
''' Flight sim types that are available to search for in the database based on the set
''' of Databases available to the user
''' </summary>
''' <remarks> Integer value is meant to indicate the bitmap value If multiple FltSimTypes
'''  are held in the same integer, the bitmask value will be = "1" followed by "0" 's
'''  the total number of 0's will record the fltSim ID as defined below</remarks>
Public Enum fltsim_type
    ''' <summary>
    ''' Each simulator has its own bit, so several can share one Integer; for example, fsx Or
    ''' prepar3d3 = 9. none = 0 means no bit is set.
    ''' </summary>
    none = 0
    fsx = 1 'FSX
    steam = 2 'FSX:SE and FS2004
    prepar3d2 = 4 'Prepar3D:1-2
    prepar3d3 = 8 'Prepar3D:3
    prepar3d4 = 16 'Prepar3D:4
    ' The other names the parts use for the same simulators.
    FSX_BOXED = fsx
    fsFSX = fsx
    fsx_steam = steam
    p3d2 = prepar3d2
    p3d3 = prepar3d3
    P3Dv3 = prepar3d3
    fsPrepar3d_v3 = prepar3d3
    p3d4 = prepar3d4
    P3Dv4 = prepar3d4
    fsPrepar3d_v4 = prepar3d4
    fsx_p3d_4 = prepar3d4
End Enum
