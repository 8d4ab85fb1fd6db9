' Chooses a status-board row template from each flight's utlstatus phase, and for landed flights
' also from the board type and the landing time. Scheduled, delayed and taxying flights share the
' delayedDeparture template, unlisted phases fall back to ontime, and items that are not flights
' get Nothing.
Imports System.Windows
Imports System.Windows.Controls

Namespace TemplateSelectors
Public Class StatusSelector
    Inherits DataTemplateSelector

    Public Property delayedDeparture As DataTemplate
    Public Property delayedArrival As DataTemplate
    Public Property boarding As DataTemplate
    Public Property departed As DataTemplate
    Public Property arriving As DataTemplate
    Public Property disembarking As DataTemplate
    Public Property ontime As DataTemplate

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

        If TypeOf (item) Is DataContainers.simulation.sb_fs_flight Then
            Dim fltValue As DataContainers.simulation.sb_fs_flight = DirectCast(item, DataContainers.simulation.sb_fs_flight)

            Select Case fltValue.utlstatus
                Case DataContainers.fltinfo.flight_phase.Scheduled, DataContainers.fltinfo.flight_phase.delayed, DataContainers.fltinfo.flight_phase.taxying
                    Return delayedDeparture
                Case DataContainers.fltinfo.flight_phase.boarding
                    Return boarding
                Case DataContainers.fltinfo.flight_phase.departed
                    Return departed
                Case DataContainers.fltinfo.flight_phase.landed
                    Select Case fltValue.sbType
                        Case DataContainers.StatusBoardType.arrival
                            ' The difference between zulu_land and zulu_sched decides the label: a
                            ' positive difference, or one below -1000, counts as delayed. A
                            ' schedule of 1400 with a landing of 1410 gives 10 and shows
                            ' delayedArrival, while a landing of 1350 gives -50 and shows ontime.
                            Dim arrivalStatus As Integer = fltValue.zulu_land - fltValue.zulu_sched
                            If arrivalStatus > 0 Or arrivalStatus < -1000 Then
                                Return delayedArrival
                            Else
                                Return ontime
                            End If
                        ' On any board type other than arrival, a landed flight shows the departed
                        ' template.
                        Case Else
                            Return departed
                    End Select
                Case DataContainers.fltinfo.flight_phase.approach
                    Return arriving
                Case DataContainers.fltinfo.flight_phase.disembarking
                    Return disembarking
                Case Else

                    Return ontime
            End Select

        End If
        Return Nothing
    End Function
End Class
End Namespace
