Option Strict On
Option Explicit On
Option Infer Off

Imports DataContainers.FltSim
Imports DataContainers.simulation
Imports DataContainers.fltinfo
Imports DataContainers.utlGlobal

Partial Public Class utlActiveSimulator
    Inherits PropertyChange

#Region "Delegates and Events (7)"

'EventHandler delegates
    ''' <summary>
    '''     Event Handler Delegate to notify subscribers that the departure and arrival boards have been updated
    ''' </summary>
    Public Delegate Sub fs_boardUpdatedEventHandler(sbDepFlightInfo As List(Of sb_fs_flight), sbArrFlightInfo As List(Of sb_fs_flight))
    
    ''' <summary>
    '''     Event Handler Delegate to notify subscribers of which aircraft are Enroute and Flight Plans are loaded
    ''' </summary>
    Public Delegate Sub fs_enrouteAircraftReadyEventHandler(fltAircraft As List(Of passedAircraft_Information))
    
    ''' <summary>
    '''     Event Handler Delegate to notify subscribers of which aircraft are loaded for a plan in progress
    ''' </summary>
    Public Delegate Sub fs_flightPlanAircraftReadyEventHandler(fltAircraft As List(Of passedAircraft_Information))

    Public Delegate Sub fs_groundAircraftReadyEventHandler(gndAircraft As List(Of passedAircraft_Information))
    
    ''' <summary>
    '''     Event Handler Delegate to tell the ControlActiveSimulator to clean up the file structure
    ''' </summary>
    ''' <param name="tailNum">String.  Tail Number of aircraft to be removed from the aircraft file</param>
    Public Delegate Sub fs_removeAircraftByTailNumberEventHandler(tailNum As String)
    
    ''' <summary>
    '''     Event Handler Delegate to notify subscribers of which aircraft are loaded for touch and go
    ''' </summary>
    Public Delegate Sub fs_touchAndGoAircraftReadyEventHandler(fltAircraft As List(Of passedAircraft_Information))
    
    ''' <summary>
    '''     Event Handler Delegate to notify parent of changes to flight plans of aircraftfor the Simulator
    ''' </summary>
    ''' <param name="tailNum">String. Tail number of aircraft on the ground</param>
    ''' <param name="newDep">String. re-planned departure point.  Empty string if not changed</param>
    ''' <param name="newArr">String. re-planned destinationation. Empty string if not changed</param>
    ''' <param name="planName">String. The flight plan file written for the aircraft's leg</param>
    Public Delegate Sub fs_updateAircraftPlanEventHandler(tailNum As String, newDep As String, newArr As String, planName As String)
    
#End Region 'Delegates and Events

End Class

'''<summary>
''' Module used to search in the various Array Lists for Static Data
'''</summary>
Namespace search
''' <summary>
''' Every routine here is a binary search. Each needs its list sorted ascending by the field it
''' compares. With duplicate keys it returns whichever match it reaches first, which may not be the
''' first one in the list.
''' </summary>
Public Module SearchRoutines
    ''' <summary>
    '''     Search the repaint list for a sort string.  Requires that the repaintList be sorted by sortString first.
    ''' </summary>
    ''' <param name="repaintList">By Ref.  List of aircraft to be repainted</param>
    ''' <param name="key">String.   Sort string of the repaint entry</param>
    ''' <returns>repaint_fleet if found, else returns null</returns>
    Public Function RepaintInformation(ByRef repaintList As List(Of repaint_fleet), key As String) As repaint_fleet
        ' The search never modifies or reassigns the list, so passing it ByRef has no effect on
        ' the caller.
        Dim min As Integer = 0
        ' An empty list gives max = -1, so the loop never runs and Nothing is returned.
        Dim max As Integer = repaintList.Count - 1

        Dim mid As Integer
        Do While (min <= max)
            ' Integer division rounds down: min = 0 and max = 9 give mid = 4. Each pass halves the
            ' range, so 1000 entries need at most 10 passes.
            mid = (min + max) \ 2
            ' StrComp with CompareMethod.Binary orders by character code, so repaintList must be
            ' sorted the same ordinal way. A culture-aware or case-insensitive sort can send the
            ' search the wrong way and miss entries that exist. Matching is case-sensitive.
            If StrComp(key, repaintList(mid).sortString, CompareMethod.Binary) = 0 Then Return repaintList(mid)
            ' Binary StrComp returns -1, 0 or 1, so -1 means the key sorts before the middle entry
            ' and the upper half is dropped.
            If StrComp(key, repaintList(mid).sortString, CompareMethod.Binary) = -1 Then
                max = mid - 1
            Else
                min = mid + 1
            End If
        Loop
        Return Nothing
    End Function

    ''' <summary>
    '''     Function to find the airport information when passing the ICAO code.  Requires that the aptLIst be sorted by ICAO first.
    ''' </summary>
    ''' <param name="aptList">By Ref.  Array of Airport Information</param>
    ''' <param name="key">String.   Airport ICAO code</param>
    ''' <returns>airport_information if found, else returns null</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function AirportByICAO(ByRef aptList As List(Of airport_information), key As String) As airport_information
        Dim min As Integer = 0
        Dim max As Integer = aptList.Count - 1

        Dim mid As Integer
        Do While (min <= max)
            mid = (min + max) \ 2
            ' The same ordinal, case-sensitive rule applies: aptList must be sorted by icao in
            ' character-code order.
            If StrComp(key, aptList(mid).icao, CompareMethod.Binary) = 0 Then Return aptList(mid)
            If StrComp(key, aptList(mid).icao, CompareMethod.Binary) = -1 Then
                max = mid - 1
            Else
                min = mid + 1
            End If
        Loop
        Return Nothing
    End Function

    ''' <summary>
    '''     Function to find the airport information when passing the IATA code.  Requires that the aptList be sorted by Airport IATA first.
    ''' </summary>
    ''' <param name="aptList">By Ref.  Array of Airport Information</param>
    ''' <param name="key">String.   Airport IATA code</param>
    ''' <returns>airport_information if found, else returns null</returns>
    Public Function AirportByIATA(ByRef aptList As List(Of airport_information), key As String) As airport_information
        Dim min As Integer = 0
        Dim max As Integer = aptList.Count - 1

        Dim mid As Integer
        Do While (min <= max)
            mid = (min + max) \ 2
            ' aptList must be sorted by iata before this call. A list still sorted by icao gives
            ' misses for codes that are present.
            If StrComp(key, aptList(mid).iata, CompareMethod.Binary) = 0 Then Return aptList(mid)
            If StrComp(key, aptList(mid).iata, CompareMethod.Binary) = -1 Then
                max = mid - 1
            Else
                min = mid + 1
            End If
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' Find aircraft information by code. Requires theList to be sorted by code in the ordinal
    ''' order StrComp Binary uses. Returns Nothing if the code is not found.
    ''' </summary>
    Public Function AircraftByCode(ByRef theList As List(Of aircraft_information), key As String) As aircraft_information
        Dim min As Integer = 0
        Dim max As Integer = theList.Count - 1

        Dim mid As Integer
        Do While (min <= max)
            mid = (min + max) \ 2
            If StrComp(key, theList(mid).code, CompareMethod.Binary) = 0 Then Return theList(mid)
            If StrComp(key, theList(mid).code, CompareMethod.Binary) = -1 Then
                max = mid - 1
            Else
                min = mid + 1
            End If
        Loop
        Return Nothing
    End Function
    ''' <summary>
    '''     Function to find the airline information when passing the airline code.  Requires that the theList be sorted by Airline code first.
    ''' </summary>
    ''' <param name="theList">By Ref.  Array of Airline Code Information</param>
    ''' <param name="key">String.   Airline Code</param>
    ''' <returns>airline_information if found, else returns null</returns>
    Public Function AirlineByCode(ByRef theList As List(Of airline_information), key As String) As airline_information
        Dim min As Integer = 0
        Dim max As Integer = theList.Count - 1

        Dim mid As Integer
        Do While (min <= max)
            mid = (min + max) \ 2
            If StrComp(key, theList(mid).code, CompareMethod.Binary) = 0 Then Return theList(mid)
            If StrComp(key, theList(mid).code, CompareMethod.Binary) = -1 Then
                max = mid - 1
            Else
                min = mid + 1
            End If
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' Find the tail number for an aircraft ID. Requires theList to be sorted ascending by acftID.
    ''' </summary>
    Public Function TailNumberByID(ByRef theList As List(Of tail_number_values), key As Integer) As String
        Dim min As Integer = 0
        Dim max As Integer = theList.Count - 1

        Dim mid As Integer
        Do While (min <= max)
            mid = (min + max) \ 2
            If key = theList(mid).acftID Then Return theList(mid).tailNumber
            If key < theList(mid).acftID Then
                max = mid - 1
            Else
                min = mid + 1
            End If
        Loop
        ' Unlike the other searches, a miss returns String.Empty rather than Nothing, so callers
        ' must test for an empty string.
        Return String.Empty
    End Function

    ''' <summary>
    '''     Function to find the country information when passing the ISO code.  Requires cList be sorted by ISO code
    ''' first.
    ''' </summary>
    ''' <param name="cList">By Ref.  Array of Country Information</param>
    ''' <param name="key">String.   Country ISO Code</param>
    ''' <returns>country_information if found, else returns null</returns>
    Public Function CountryByISO(ByRef cList As List(Of country_information), key As String) As country_information
        Dim min As Integer = 0
        Dim max As Integer = cList.Count - 1

        Dim mid As Integer
        Do While (min <= max)
            mid = (min + max) \ 2
            ' cList must be sorted by iso in character-code order. Codes that differ only in case
            ' do not match.
            If StrComp(key, cList(mid).iso, CompareMethod.Binary) = 0 Then Return cList(mid)
            If StrComp(key, cList(mid).iso, CompareMethod.Binary) = -1 Then
                max = mid - 1
            Else
                min = mid + 1
            End If
        Loop
        Return Nothing
    End Function


End Module
End Namespace
