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
End Enum
End Namespace
