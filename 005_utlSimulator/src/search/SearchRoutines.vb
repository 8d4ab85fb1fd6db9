Option Compare Binary
Option Explicit On
Option Strict On

Namespace search
Public Module SearchRoutines

#Region "FltSim"

    ''' <summary>
    ''' Binary search over repaintList, which must already be in ascending binary StrComp order of
    ''' sortString, as RepaintsInformation leaves it. With any other order, entries that are present
    ''' can be missed.
    ''' </summary>
    Public Function RepaintInformation(ByRef repaintList As List(Of DataContainers.FltSim.repaint_fleet), ByVal key As String) As DataContainers.FltSim.repaint_fleet
        Dim middle As Integer
        Dim low As Integer = 0
        Dim high As Integer = repaintList.Count - 1
        While low <= high
            ' Integer division rounds down, so low 0 and high 4 give middle 2.
            middle = (low + high) \ 2
            If StrComp(key, repaintList(middle).sortString) = 0 Then
                Return repaintList(middle)
            ElseIf (StrComp(key, repaintList(middle).sortString) = -1) Then
                high = middle - 1
            Else
                low = middle + 1
            End If
        End While
        ' Reached once the range is empty. This includes an empty list, where high starts at -1
        ' and the loop never runs.
        Return Nothing
    End Function
#End Region

#Region "fltInfo"
    ''' <summary>
    ''' Search routine for the airport routines.  Finds the location
    ''' in the list of airports where the airport that has been passed
    ''' is contained.  
    ''' </summary>
    ''' <param name="aptList">List of airports</param>
    ''' <param name="key">Airport to be found</param>
    Public Function AirportByICAO(ByRef aptList As List(Of DataContainers.fltinfo.airport_information), ByVal key As String) As DataContainers.fltinfo.airport_information
        ' The list must be in ascending binary order of icao, as Airports_ByICAO produces. With
        ' duplicate codes, any one of the matches may be returned.
        Dim middle As Integer
        Dim low As Integer = 0
        Dim high As Integer = aptList.Count - 1
        While low <= high
            middle = (low + high) \ 2
            ' Option Compare Binary makes StrComp compare by character code, so case matters: a
            ' lowercase key never matches an uppercase icao.
            If StrComp(key, aptList(middle).icao) = 0 Then
                Return aptList(middle)
            ElseIf (StrComp(key, aptList(middle).icao) = -1) Then
                high = middle - 1
            Else
                low = middle + 1
            End If
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Search routine for aircraft routines.  Finds the location
    ''' in the list of aircraft that the aircraft being passed is
    ''' contained.
    ''' </summary>
    ''' <param name="theList">List of aircraft</param>
    ''' <param name="key">Aircraft to be found</param>
    Public Function AircraftByCode(ByRef theList As List(Of DataContainers.fltinfo.aircraft_information), ByVal key As String) As DataContainers.fltinfo.aircraft_information
        ' Requires the list sorted by code with the same binary comparison, as the List overload
        ' of Aircraft_ByCode leaves it.
        Dim middle As Integer
        Dim low As Integer = 0
        Dim high As Integer = theList.Count - 1
        While low <= high
            middle = (low + high) \ 2
            If StrComp(key, theList(middle).code) = 0 Then
                Return theList(middle)
            ElseIf (StrComp(key, theList(middle).code) = -1) Then
                high = middle - 1
            Else
                low = middle + 1
            End If
        End While
        Return Nothing
    End Function
    ''' <summary>
    ''' Search routine for Airline routines.  Finds the location in
    ''' the list of airlines the airline being passed is contained.
    ''' </summary>
    ''' <param name="theList">List of airlines</param>
    ''' <param name="key">Airline to be found.</param>
    Public Function AirlineByCode(ByRef theList As List(Of DataContainers.fltinfo.airline_information), ByVal key As String) As DataContainers.fltinfo.airline_information
        ' Same precondition on code, met by the List overload of Airlines_ByCode.
        Dim middle As Integer
        Dim low As Integer = 0
        Dim high As Integer = theList.Count - 1
        While low <= high
            middle = (low + high) \ 2
            If StrComp(key, theList(middle).code) = 0 Then
                Return theList(middle)
            ElseIf (StrComp(key, theList(middle).code) = -1) Then
                high = middle - 1
            Else
                low = middle + 1
            End If
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Needs the list ascending by acftID, as TailNumbersByAircraftID sorts it. Keys are compared
    ''' as numbers, not strings.
    ''' </summary>
    Public Function TailNumberByID(ByRef theList As List(Of DataContainers.fltinfo.tail_number_values), ByVal key As Int32) As DataContainers.fltinfo.tail_number_values
        Dim middle As Integer
        Dim low As Integer = 0
        Dim high As Integer = theList.Count - 1
        While low <= high
            middle = (low + high) \ 2
            If key = theList(middle).acftID Then
                Return theList(middle)
            ElseIf key < theList(middle).acftID Then
                high = middle - 1
            Else
                low = middle + 1
            End If
        End While
        Return Nothing
    End Function

#End Region

#Region "utlGlobal"

    ''' <summary>
    ''' Needs cList ascending by iso. The sort of the same name orders with the string &gt;
    ''' operator, which under Option Compare Binary gives the same order StrComp uses here.
    ''' </summary>
    Public Function CountryByISO(ByRef cList As List(Of DataContainers.utlGlobal.country_information), ByVal key As String) As DataContainers.utlGlobal.country_information
        Dim middle As Integer
        Dim low As Integer = 0
        Dim high As Integer = cList.Count - 1
        While low <= high
            middle = (low + high) \ 2
            If StrComp(key, cList(middle).iso) = 0 Then
                Return cList(middle)
            ElseIf (StrComp(key, cList(middle).iso) = -1) Then
                high = middle - 1
            Else
                low = middle + 1
            End If
        End While
        Return Nothing
    End Function
#End Region

End Module
End Namespace
