''' <summary>
''' Groups six string lists: three plain lists and three matching not_ counterparts.
''' </summary>
Public Class limiting_lists
    ''' <summary>
    ''' Each list is created empty when the object is constructed.
    ''' </summary>
    Property eqpList As New List(Of String)
    Property airList As New List(Of String)
    Property aptList As New List(Of String)
    Property not_eqpList As New List(Of String)
    Property not_airList As New List(Of String)
    Property not_aptList As New List(Of String)
End Class
