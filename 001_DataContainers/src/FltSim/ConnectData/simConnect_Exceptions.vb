' Lists the error kinds a SimConnect link can report, plus none for no error; no member has an
' explicit value, so each counts up from zero in declaration order.
Namespace FltSim.ConnectData
Public Enum simConnect_Exceptions
    ''' <summary>
    ''' none is 0, so an unset field of this type reads as no error.
    ''' </summary>
    none
    generic
    size_mismatch
    unrecognized_id
    unopened
    version_mismatch
    too_many_groups
    name_unrecognized
    too_man_event_names
    event_id_duplicate
    too_many_maps
    too_many_objects
    too_many_requests
    weather_invalid_port
    weather_invalid_metar
    weather_unable_get_observation
    weather_unable_create_station
    weather_unable_remove_station
    invalid_data_type
    invalid_data_size
    data_error
    invalid_array
    create_object_failed
    load_flightplan_failed
    operation_invalid_for_object_type
    illegal_operation
    already_subscribed
    invalid_enum
    definition_error
    duplicate_id
    datum_id
    out_of_bounds
    already_created
    object_outside_reality_bubble
    object_container
    object_ai
    object_atc
    object_schedule
End Enum
End Namespace
