''' <summary>
''' The drawing size of an aircraft type (aircraft_information.drawSize, handed on as
''' aircraft_drawing_information.equip). Each value is the index of its outline in
''' flightview_aircraft, in the order fvAircraft builds them.
''' </summary>
Public Enum areqEquipLevel
    ultra = 0
    heavy = 1
    medium = 2
    normal = 3
    dashEight = 4
    turboprop = 5
    regionalJet = 6
    bizjet = 7
    twinProp = 8
    lightProp = 9
End Enum
