' Two DataTemplateSelectors choose a template from an item's data: one by an airline entry's
' display type, the other by a flight's phase and, for arrivals, how late it lands. Each template
' is a plain property that must be assigned before selection. An unassigned property, or an item
' of the wrong type, yields Nothing, which means no template is chosen.
Imports DataContainers
Imports System.Windows
Imports System.Windows.Controls

Namespace TemplateSelectors
    Public Class AirlineTypeSelector : Inherits DataTemplateSelector

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

            ' Only the exact display types "carrier" and "operator" pick their own templates; any
            ' other value, including Nothing, gets the header template.
            If TypeOf item Is fltinfo.airline_selection_item Then
                Dim al As fltinfo.airline_selection_item = DirectCast(item, fltinfo.airline_selection_item)
                Select Case al.DisplayType
                    Case "carrier" : Return Me.carrier
                    Case "operator" : Return Me.operating
                    Case Else : Return Me.operatingHeader
                End Select
            End If
            Return Nothing

        End Function


        ''' <summary>
        ''' The templates are plain CLR properties, not dependency properties, so they can be
        ''' assigned but cannot be the target of a binding.
        ''' </summary>
        Private _carrier As DataTemplate
        Public Property carrier() As DataTemplate
            Get
                Return _carrier
            End Get
            Set(ByVal value As DataTemplate)
                _carrier = value
            End Set
        End Property

        Private _operating As DataTemplate
        Public Property operating() As DataTemplate
            Get
                Return _operating
            End Get
            Set(ByVal value As DataTemplate)
                _operating = value
            End Set
        End Property

        Private _operatingHeader As DataTemplate
        Public Property operatingHeader() As DataTemplate
            Get
                Return _operatingHeader
            End Get
            Set(ByVal value As DataTemplate)
                _operatingHeader = value
            End Set
        End Property
    End Class

    Public Class StatusSelector : Inherits DataTemplateSelector

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

            If TypeOf item Is simulation.sb_flight_info Then
                Dim sb As simulation.sb_flight_info = DirectCast(item, simulation.sb_flight_info)
                Dim delay As Integer

                ' Phases not listed below fall through to the on-time template.
                Select Case sb.status

                    ' These three phases share the delayed-departure template.
                    Case fltinfo.flight_phase.delayedPax, _
                         fltinfo.flight_phase.sbo, _
                         fltinfo.flight_phase.taxi_out
                        Return Me.delayedDeparture

                    Case fltinfo.flight_phase.boarding
                        Return Me.boarding

                    Case fltinfo.flight_phase.climbing
                        Return Me.departed

                    Case fltinfo.flight_phase.descending
                        ' A descending flight counts as departed on any board that is not an
                        ' arrivals board.
                        Select Case sb.bType
                            Case StatusBoardType.Arrival 'arrivals.
                                ' delay is the landing time minus the scheduled arrival, in
                                ' whatever units times.zulu holds. Both a positive delay and one
                                ' below -1000 select delayedArrival. For example, 5 or -1200 picks
                                ' delayedArrival, while 0 or -10 picks ontime.
                                delay = sb.times.zulu.land - sb.times.zulu.schedArrival
                                If delay > 0 Or delay < -1000 Then Return Me.delayedArrival
                                Return Me.ontime
                            Case Else
                                Return Me.departed
                        End Select

                    Case fltinfo.flight_phase.onCousewayArrival
                        Return Me.arriving

                    Case fltinfo.flight_phase.disembarking
                        Return Me.disembarking

                    Case Else
                        Return Me.ontime

                End Select
            End If
            Return Nothing

        End Function


        Private _delayedDeparture As DataTemplate
        Public Property delayedDeparture() As DataTemplate
            Get
                Return _delayedDeparture
            End Get
            Set(ByVal value As DataTemplate)
                _delayedDeparture = value
            End Set
        End Property

        Private _delayedArrival As DataTemplate
        Public Property delayedArrival() As DataTemplate
            Get
                Return _delayedArrival
            End Get
            Set(ByVal value As DataTemplate)
                _delayedArrival = value
            End Set
        End Property

        Private _boarding As DataTemplate
        Public Property boarding() As DataTemplate
            Get
                Return _boarding
            End Get
            Set(ByVal value As DataTemplate)
                _boarding = value
            End Set
        End Property

        Private _departed As DataTemplate
        Public Property departed() As DataTemplate
            Get
                Return _departed
            End Get
            Set(ByVal value As DataTemplate)
                _departed = value
            End Set
        End Property

        Private _arriving As DataTemplate
        Public Property arriving() As DataTemplate
            Get
                Return _arriving
            End Get
            Set(ByVal value As DataTemplate)
                _arriving = value
            End Set
        End Property

        Private _disembarking As DataTemplate
        Public Property disembarking() As DataTemplate
            Get
                Return _disembarking
            End Get
            Set(ByVal value As DataTemplate)
                _disembarking = value
            End Set
        End Property

        Private _ontime As DataTemplate
        Public Property ontime() As DataTemplate
            Get
                Return _ontime
            End Get
            Set(ByVal value As DataTemplate)
                _ontime = value
            End Set
        End Property
    End Class

End Namespace
