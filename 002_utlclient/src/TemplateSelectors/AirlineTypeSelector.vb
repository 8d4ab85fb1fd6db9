' Picks the row template for airline selection items by their DisplayType: "carrier" and
' "operator" get their own templates, any other string gets the header template, and items of
' other types get Nothing.
Imports System.Windows
Imports System.Windows.Controls

Namespace TemplateSelectors
Public Class AirlineTypeSelector
    Inherits DataTemplateSelector

    ''' <summary>
    ''' These templates are assigned from outside, and a template left unset is returned as Nothing
    ''' for its case.
    ''' </summary>
    Public Property carrier As DataTemplate
    Public Property operating As DataTemplate
    Public Property operatingHeader As DataTemplate

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
        If TypeOf (item) Is DataContainers.fltinfo.airline_selection_item Then
            Dim ty As DataContainers.fltinfo.airline_selection_item = DirectCast(item, DataContainers.fltinfo.airline_selection_item)
            Select Case ty.DisplayType
                Case "carrier"
                    Return carrier
                Case "operator"
                    Return operating
                Case Else
                    Return operatingHeader
            End Select

        End If
        Return Nothing
    End Function
End Class
End Namespace
