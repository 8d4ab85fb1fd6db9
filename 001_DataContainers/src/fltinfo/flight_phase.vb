Namespace fltinfo
''' <summary>
''' Values count from creation = 0 in declaration order; reordering renumbers them.
''' </summary>
Public Enum flight_phase
    creation
    sleep
    delayed_maintenance
    delayed_wx
    delayed_aircraft
    emplane
    taxi_out
    enroute
    taxi_in
    deplane
    complete
    failed
    cancelled
    remove
    ' The phases utlActiveSimulator gives its aircraft (simAircraft.status) and its in-simulator
    ' board rows (sb_fs_flight.utlstatus). INVALID: the aircraft's data are incomplete; destroyed:
    ' the aircraft is dropped from the list; error: its update failed. clearance, push_start,
    ' disembark and before_takeoff follow the simulator's AI states (clearance, push back and taxi
    ' out, rollout and taxi in, airborne); active and servicing are board rows whose aircraft is
    ' elsewhere (arriving flight, departing flight).
    INVALID
    destroyed
    [error]
    clearance
    push_start
    disembark
    before_takeoff
    check_for_update
    loading
    final_load
    accepting_boarders
    active
    servicing
    ' The phases utlSimulator gives its simulated flights (simFlight.status): on_ground from load
    ' to boarding (delayed_on_ground when a weather delay moved the departure), timed_out when a
    ' flight never left before its cancel time, fs_end when the simulator has pushed it back.
    on_ground
    delayed_on_ground
    delayed_boarding
    timed_out
    fs_end
    ' A delayed flight on the in-simulator board (002 StatusSelector).
    delayed
    ' Phases UTLive's status board tests (SB_ViewModel counts, StatusSelector) that no simulated
    ' flight takes: simFlight has one phase in the air (in_flight), so a flight in the air meets
    ' the board's descending rules, and no flight is diverted.
    climbing
    diverted
    ' Aliases: the windows of a leg under utlActiveSimulator's names (board..depart, depart..takeoff,
    ' takeoff..land, land..arrive, arrive..complete, parked between legs).
    boarding = emplane
    DEPARTING = taxi_out
    FLYING = enroute
    ARRIVING = taxi_in
    ARRIVED = deplane
    PARKED = sleep
    ' Aliases: utlSimulator's names for the same windows.
    in_flight = enroute
    deplaning = deplane
    completed = complete
    cancel = cancelled
    ' Aliases: the in-simulator board's names (002 StatusSelector) for the phases utlActiveSimulator
    ' gives its board rows: parked before boarding, push back and taxi out under the simulator's
    ' control, then the windows depart..takeoff, takeoff..land, land..arrive, arrive..complete.
    Scheduled = sleep
    taxying = push_start
    departed = taxi_out
    approach = enroute
    landed = taxi_in
    disembarking = deplane
    ' Aliases: UTLive's status board names (SB_ViewModel counts, StatusSelector) for the phases
    ' simFlight gives: at the gate boarding before departure, at the gate after arrival, leg done,
    ' in the air, landed and taxiing in, and the two delays on the ground before departure.
    take_off = taxi_out
    pre_ground = emplane
    post_ground = deplane
    post_flight = complete
    descending = enroute
    onCousewayArrival = taxi_in
    delayedPax = delayed_boarding
    sbo = delayed_on_ground
End Enum
End Namespace
