' Moves three combo boxes between grid rows 1, 3 and 5 and renames the three captions, so the
' chosen radio button's field comes first. Airline order is carrier, operator, equipment;
' equipment order is equipment, carrier, operator.
Imports System.Windows
Imports System.Windows.Controls

Namespace UserControl
Public Class config_utAircraft
    Private Sub radioAirline_Checked(sender As Object, e As RoutedEventArgs) Handles radioAirline.Checked
        If radioAirline.IsChecked = True Then
            ' Only the combos' Grid.Row values change; the labels keep their places and get new
            ' text to match.
            combo_carrier.SetValue(Grid.RowProperty, 1)
            combo_operator.SetValue(Grid.RowProperty, 3)
            combo_equipment.SetValue(Grid.RowProperty, 5)
            lbl_Top.Text = "carrier"
            lbl_Middle.Text = "operator"
            lbl_Bottom.Text = "equipment"
        End If
    End Sub

    Private Sub radioEquipment_Checked(sender As Object, e As RoutedEventArgs) Handles radioEquipment.Checked
        ' IsChecked is a nullable Boolean, so only a definite True changes the layout.
        If radioEquipment.IsChecked = True Then
            combo_carrier.SetValue(Grid.RowProperty, 3)
            combo_operator.SetValue(Grid.RowProperty, 5)
            combo_equipment.SetValue(Grid.RowProperty, 1)
            lbl_Top.Text = "equipment"
            lbl_Middle.Text = "carrier"
            lbl_Bottom.Text = "operator"
        End If
    End Sub
End Class
End Namespace
