Imports System.Collections.ObjectModel
Imports DataContainers

Partial Public Class UI_ViewModel

#Region "Load the active simulator"
    ''' <summary>
    ''' Reads the aircraft of the active simulator (settings.fsInfo) and rebuilds the lists, repaints
    ''' and cfg labels from them; runs on the task that execute_setActiveSimulator starts.
    ''' </summary>
    Private Sub load_simulator()
        ' All the rebuilding is done by task_update_aircraft_selection; this method only passes it
        ' the simulator chosen in settings.fsInfo.
        task_update_aircraft_selection(True, settings.fsInfo)
    End Sub
#End Region

#Region "Installed aircraft choice"
    ''' <summary>
    ''' Setting a type refills variationList with the distinct variations of installed aircraft that
    ''' have the current manufacturer and this type, sorted by variation; when settings.aiOnly is
    ''' set, only aircraft with isAI count.
    ''' </summary>
    Public Property selectedType As String
        Get
            Return _selectedType
        End Get
        Set(ByVal value As String)
            ' As with selectedManufacturer, an empty choice keeps the previous one.
            If value = String.Empty Then Return
            ' In Visual Basic a Nothing string equals String.Empty, so the guard above ignores
            ' both Nothing and "".
            _selectedType = value
            OnPropertyChanged("selectedType")
            variationList = (From a In fs_installed_aircraft
                             Where a.ui_manufacturer = selectedManufacturer AndAlso a.ui_type = value AndAlso (a.isAI OrElse Not settings.aiOnly)
                             Select a.ui_variation Order By ui_variation).Distinct.ToList
        End Set
    End Property

    ''' <summary>
    ''' Unlike selectedType, only Nothing is ignored here; an empty string is stored and used in the
    ''' lookup below.
    ''' </summary>
    Public Property selectedVariation As String
        Get
            Return _selectedVariation
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then Return
            _selectedVariation = value
            OnPropertyChanged("selectedVariation")
            ' Takes the first installed aircraft matching manufacturer, type and variation, or
            ' Nothing if none does; this lookup does not apply the aiOnly filter.
            selectedPossibleAssign = fs_installed_aircraft.FirstOrDefault(Function(a) a.ui_manufacturer = selectedManufacturer AndAlso a.ui_type = selectedType AndAlso a.ui_variation = value)
        End Set
    End Property

    ''' <summary>
    ''' The installed aircraft that assignAircraft adds to the chosen fleet.
    ''' </summary>
    Public Property selectedPossibleAssign As FltSim.fs_aircraft_information
        Get
            Return _selectedPossibleAssign
        End Get
        Set(ByVal value As FltSim.fs_aircraft_information)
            _selectedPossibleAssign = value
            OnPropertyChanged("selectedPossibleAssign")
        End Set
    End Property

    Private Function compare_manufacturers(ByVal x As String, ByVal y As String) As Integer
        ' Case is ignored under the current culture, so "boeing" and "Boeing" compare as 0.
        Return String.Compare(x, y, StringComparison.CurrentCultureIgnoreCase)
    End Function

    Private Function compare_types(ByVal x As String, ByVal y As String) As Integer
        Return String.Compare(x, y, StringComparison.CurrentCultureIgnoreCase)
    End Function
#End Region

#Region "Fleets of the schedule (equipment, carrier, operator)"
    ' The three lists are a chain: equipment, carrier, operator (repaintSort equipment) or carrier,
    ' operator, equipment (repaintSort carrier). Each list holds the codes the schedule flies under
    ' the choices before it; choosing all three shows that fleet's repaints.

    Public Property utEquipmentList As ObservableCollection(Of fltinfo.aircraft_information)
        Get
            Return _utEquipmentList
        End Get
        Set(ByVal value As ObservableCollection(Of fltinfo.aircraft_information))
            _utEquipmentList = value
            OnPropertyChanged("utEquipmentList")
            ' Replacing the list clears its selection, and that setter calls show_fleet_repaints,
            ' so any new list empties the shown repaints until all three choices are made again.
            utSelectedEquipment = Nothing
        End Set
    End Property

    Public Property utCarrierList As ObservableCollection(Of fltinfo.airline_information)
        Get
            Return _utCarrierList
        End Get
        Set(ByVal value As ObservableCollection(Of fltinfo.airline_information))
            _utCarrierList = value
            OnPropertyChanged("utCarrierList")
            ' Same rule as for the equipment list: a new carrier list drops the chosen carrier and
            ' empties the shown repaints.
            utSelectedCarrier = Nothing
        End Set
    End Property

    Public Property utOperatorList As ObservableCollection(Of fltinfo.airline_information)
        Get
            Return _utOperatorList
        End Get
        Set(ByVal value As ObservableCollection(Of fltinfo.airline_information))
            _utOperatorList = value
            OnPropertyChanged("utOperatorList")
            utSelectedOperator = Nothing
        End Set
    End Property

    Public Property utSelectedEquipment As fltinfo.aircraft_information
        Get
            Return _utSelectedEquipment
        End Get
        Set(ByVal value As fltinfo.aircraft_information)
            _utSelectedEquipment = value
            OnPropertyChanged("utSelectedEquipment")
            ' In equipment order the equipment heads the chain, so choosing one refills the
            ' carriers (which also empties the operators); in carrier order the equipment is the
            ' last link and only the repaints refresh.
            If value IsNot Nothing AndAlso settings.repaintSort <> RepaintSortType.carrier Then updateCarrierList(value.code)
            show_fleet_repaints()
        End Set
    End Property

    Public Property utSelectedCarrier As fltinfo.airline_information
        Get
            Return _utSelectedCarrier
        End Get
        Set(ByVal value As fltinfo.airline_information)
            _utSelectedCarrier = value
            OnPropertyChanged("utSelectedCarrier")
            ' In both orders the carrier comes before the operator, so choosing a carrier always
            ' refills the operators.
            If value IsNot Nothing Then update_operator_list(value.code)
            show_fleet_repaints()
        End Set
    End Property

    Public Property utSelectedOperator As fltinfo.airline_information
        Get
            Return _utSelectedOperator
        End Get
        Set(ByVal value As fltinfo.airline_information)
            _utSelectedOperator = value
            OnPropertyChanged("utSelectedOperator")
            ' In carrier order an operator plus the chosen carrier refills the equipment list;
            ' that replaces utSelectedEquipment with Nothing, so the repaints stay empty until an
            ' equipment is picked.
            If value IsNot Nothing AndAlso settings.repaintSort = RepaintSortType.carrier AndAlso utSelectedCarrier IsNot Nothing Then updateEquipmentList(utSelectedCarrier.code, value.code)
            show_fleet_repaints()
        End Set
    End Property

    ''' <summary>
    ''' Equipment flown by the carrier and operator given (an empty code means any).
    ''' </summary>
    Private Sub updateEquipmentList(ByVal cCode As String, ByVal oCode As String)
        ' An empty code drops its filter. For example, ("", "") yields every equipment code the
        ' schedule flies, and ("AB", "") yields all equipment flown by carrier AB under any
        ' operator.
        Dim codes = (From f In sim.sched.flight
                     Where (cCode = String.Empty OrElse f.cCode = cCode) AndAlso (oCode = String.Empty OrElse f.oCode = oCode)
                     Select f.eCode).Distinct.ToList
        ' Only codes that have an entry in sim.info.aircraft appear. Schedule codes with no such
        ' entry are left out.
        utEquipmentList = New ObservableCollection(Of fltinfo.aircraft_information)(From a In sim.info.aircraft Where codes.Contains(a.code) Order By a.name)
        ' In equipment order, carrier and operator follow the equipment and must be chosen again.
        ' In carrier order they were chosen first, so they are kept.
        If settings.repaintSort <> RepaintSortType.carrier Then
            utCarrierList = New ObservableCollection(Of fltinfo.airline_information)
            utOperatorList = New ObservableCollection(Of fltinfo.airline_information)
        End If
    End Sub

    ''' <summary>
    ''' Carriers that fly the equipment given (an empty code means any).
    ''' </summary>
    Private Sub updateCarrierList(ByVal eCode As String)
        Dim codes = (From f In sim.sched.flight Where eCode = String.Empty OrElse f.eCode = eCode Select f.cCode).Distinct.ToList
        ' Sorted by airline name. A carrier code missing from sim.info.airlines does not appear.
        utCarrierList = New ObservableCollection(Of fltinfo.airline_information)(From a In sim.info.airlines Where codes.Contains(a.code) Order By a.name)
        utOperatorList = New ObservableCollection(Of fltinfo.airline_information)
        ' In carrier order the equipment depends on carrier and operator, so a new carrier list
        ' empties it.
        If settings.repaintSort = RepaintSortType.carrier Then utEquipmentList = New ObservableCollection(Of fltinfo.aircraft_information)
    End Sub

    ''' <summary>
    ''' Operators flying for the carrier given (and, in equipment order, the chosen equipment).
    ''' </summary>
    Private Sub update_operator_list(ByVal cCode As String)
        Dim eCode As String = String.Empty
        ' In carrier order the equipment is chosen after the operator, so it must not filter the
        ' operators; an empty eCode means any equipment.
        If settings.repaintSort <> RepaintSortType.carrier AndAlso utSelectedEquipment IsNot Nothing Then eCode = utSelectedEquipment.code
        Dim codes = (From f In sim.sched.flight Where f.cCode = cCode AndAlso (eCode = String.Empty OrElse f.eCode = eCode) Select f.oCode).Distinct.ToList
        utOperatorList = New ObservableCollection(Of fltinfo.airline_information)(From a In sim.info.airlines Where codes.Contains(a.code) Order By a.name)
        ' A new operator list in carrier order invalidates the equipment choice, which is rebuilt
        ' once an operator is chosen.
        If settings.repaintSort = RepaintSortType.carrier Then utEquipmentList = New ObservableCollection(Of fltinfo.aircraft_information)
    End Sub

    ''' <summary>
    ''' Shows the repaints assigned to the chosen fleet (copies, so that nothing changes until
    ''' saveAircraftRepaints); with no complete choice or no such fleet the list is empty.
    ''' </summary>
    Private Sub show_fleet_repaints()
        assignedRepaints = New ObservableCollection(Of FltSim.repaint_visual)
        ' Both collections are reset before the checks below, so an incomplete choice or an
        ' unknown fleet leaves them empty rather than showing the previous fleet's repaints.
        _origRepaints.Clear()
        If utSelectedEquipment Is Nothing OrElse utSelectedCarrier Is Nothing OrElse utSelectedOperator Is Nothing Then Return

        ' A fleet is matched on all three codes; if several match, the first is used.
        Dim fleet As FltSim.repaint_fleet = repaintsInfo.repaints.FirstOrDefault(Function(f) f.equip = utSelectedEquipment.code AndAlso f.car = utSelectedCarrier.code AndAlso f.oper = utSelectedOperator.code)
        If fleet Is Nothing Then Return
        For Each v In fleet.vis
            assignedRepaints.Add(CType(v.Clone, FltSim.repaint_visual))
            ' A second, separate clone is kept, so edits to the shown items leave _origRepaints as
            ' it was loaded.
            _origRepaints.Add(CType(v.Clone, FltSim.repaint_visual))
        Next
    End Sub
#End Region

End Class
