' Numbers the twelve sections of a METAR weather report from 0 to 11, from station_id through
' baro.
Namespace FltSim
Public Enum metar_section
    station_id = 0
    report_type = 1
    report_style = 2
    datetime = 3
    wind_info = 4
    wind_minmax = 5
    vis = 6
    rvr = 7
    pres_cond = 8
    sky_cond = 9
    temp = 10
    baro = 11
End Enum
End Namespace
